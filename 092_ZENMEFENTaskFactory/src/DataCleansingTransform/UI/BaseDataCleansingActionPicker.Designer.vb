Namespace DataCleansingTransform.UI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BaseDataCleansingActionPicker
    Inherits DevExpress.XtraEditors.XtraUserControl

    'UserControl overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(BaseDataCleansingActionPicker))
        Me.GridControl2 = New DevExpress.XtraGrid.GridControl
        Me.GridView2 = New DevExpress.XtraGrid.Views.Grid.GridView
        Me.colParaName = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colParaBindingType = New DevExpress.XtraGrid.Columns.GridColumn
        Me.RepositoryItemParameterBindingType = New DevExpress.XtraEditors.Repository.RepositoryItemImageComboBox
        Me.components = New System.ComponentModel.Container
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.colParaValue = New DevExpress.XtraGrid.Columns.GridColumn
        Me.RepositoryItemParameterValue = New DevExpress.XtraEditors.Repository.RepositoryItemPopupContainerEdit
        Me.PopupContainerControl1 = New DevExpress.XtraEditors.PopupContainerControl
        Me.lblValueCaption = New DevExpress.XtraEditors.LabelControl
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl
        Me.cmbParameterType = New DevExpress.XtraEditors.ImageComboBoxEdit
        Me.cmdPopupEditCancel = New DevExpress.XtraEditors.SimpleButton
        Me.cmdPopupEditOK = New DevExpress.XtraEditors.SimpleButton
        Me.lstVariablsOrColumns = New DevExpress.XtraEditors.ImageComboBoxEdit
        Me.ValueEdit1 = New ValueEdit
        Me.lblParameters = New DevExpress.XtraEditors.LabelControl
        Me.cmbAction = New DevExpress.XtraEditors.LookUpEdit
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl
        Me.SplitContainerControl1 = New DevExpress.XtraEditors.SplitContainerControl
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl
        Me.cmdView = New DevExpress.XtraEditors.SimpleButton
        Me.lblPropInfo = New DevExpress.XtraEditors.LabelControl
        Me.ColumnActionLookupEdit = New DevExpress.XtraEditors.LookUpEdit
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl
        CType(Me.GridControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemParameterBindingType, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemParameterValue, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PopupContainerControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PopupContainerControl1.SuspendLayout()
        CType(Me.cmbParameterType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lstVariablsOrColumns.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmbAction.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SplitContainerControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainerControl1.SuspendLayout()
        CType(Me.ColumnActionLookupEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GridControl2
        '
        Me.GridControl2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl2.Location = New System.Drawing.Point(0, 0)
        Me.GridControl2.MainView = Me.GridView2
        Me.GridControl2.Name = "GridControl2"
        Me.GridControl2.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.RepositoryItemParameterBindingType, Me.RepositoryItemParameterValue})
        Me.GridControl2.Size = New System.Drawing.Size(444, 173)
        Me.GridControl2.TabIndex = 10
        Me.GridControl2.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView2})
        '
        'GridView2
        '
        Me.GridView2.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colParaName, Me.colParaBindingType, Me.colParaValue})
        Me.GridView2.GridControl = Me.GridControl2
        Me.GridView2.Name = "GridView2"
        Me.GridView2.OptionsCustomization.AllowFilter = False
        Me.GridView2.OptionsView.ShowGroupPanel = False
        Me.GridView2.OptionsView.ShowIndicator = False
        '
        'colParaName
        '
        Me.colParaName.Caption = "Name"
        Me.colParaName.FieldName = "Name"
        Me.colParaName.Name = "colParaName"
        Me.colParaName.OptionsColumn.AllowEdit = False
        Me.colParaName.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colParaName.OptionsColumn.AllowMerge = DevExpress.Utils.DefaultBoolean.[False]
        Me.colParaName.Visible = True
        Me.colParaName.VisibleIndex = 0
        Me.colParaName.Width = 166
        '
        'colParaBindingType
        '
        Me.colParaBindingType.ColumnEdit = Me.RepositoryItemParameterBindingType
        Me.colParaBindingType.FieldName = "BindingType"
        Me.colParaBindingType.Name = "colParaBindingType"
        Me.colParaBindingType.OptionsColumn.AllowEdit = False
        Me.colParaBindingType.OptionsColumn.AllowMove = False
        Me.colParaBindingType.OptionsColumn.AllowSize = False
        Me.colParaBindingType.OptionsColumn.FixedWidth = True
        Me.colParaBindingType.OptionsColumn.ShowCaption = False
        Me.colParaBindingType.Visible = True
        Me.colParaBindingType.VisibleIndex = 1
        Me.colParaBindingType.Width = 20
        '
        'RepositoryItemParameterBindingType
        '
        Me.RepositoryItemParameterBindingType.AutoHeight = False
        Me.RepositoryItemParameterBindingType.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.RepositoryItemParameterBindingType.EditFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.RepositoryItemParameterBindingType.Items.AddRange(New DevExpress.XtraEditors.Controls.ImageComboBoxItem() {New DevExpress.XtraEditors.Controls.ImageComboBoxItem("Direct", 0, 0), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("Column", 1, 1), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("Variable", 2, 2)})
        Me.RepositoryItemParameterBindingType.Name = "RepositoryItemParameterBindingType"
        Me.RepositoryItemParameterBindingType.SmallImages = Me.ImageList1
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "constant")
        Me.ImageList1.Images.SetKeyName(1, "column")
        Me.ImageList1.Images.SetKeyName(2, "variable")
        Me.ImageList1.Images.SetKeyName(3, "sysvariable")
        '
        'colParaValue
        '
        Me.colParaValue.Caption = "Value"
        Me.colParaValue.ColumnEdit = Me.RepositoryItemParameterValue
        Me.colParaValue.FieldName = "Value"
        Me.colParaValue.Name = "colParaValue"
        Me.colParaValue.ShowButtonMode = DevExpress.XtraGrid.Views.Base.ShowButtonModeEnum.ShowAlways
        Me.colParaValue.Visible = True
        Me.colParaValue.VisibleIndex = 2
        Me.colParaValue.Width = 175
        '
        'RepositoryItemParameterValue
        '
        Me.RepositoryItemParameterValue.AutoHeight = False
        Me.RepositoryItemParameterValue.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.RepositoryItemParameterValue.ButtonsStyle = DevExpress.XtraEditors.Controls.BorderStyles.HotFlat
        Me.RepositoryItemParameterValue.CloseOnLostFocus = False
        Me.RepositoryItemParameterValue.CloseOnOuterMouseClick = False
        Me.RepositoryItemParameterValue.Name = "RepositoryItemParameterValue"
        Me.RepositoryItemParameterValue.PopupControl = Me.PopupContainerControl1
        Me.RepositoryItemParameterValue.ShowPopupCloseButton = False
        '
        'PopupContainerControl1
        '
        Me.PopupContainerControl1.Controls.Add(Me.lblValueCaption)
        Me.PopupContainerControl1.Controls.Add(Me.LabelControl2)
        Me.PopupContainerControl1.Controls.Add(Me.cmbParameterType)
        Me.PopupContainerControl1.Controls.Add(Me.cmdPopupEditCancel)
        Me.PopupContainerControl1.Controls.Add(Me.cmdPopupEditOK)
        Me.PopupContainerControl1.Controls.Add(Me.lstVariablsOrColumns)
        Me.PopupContainerControl1.Controls.Add(Me.ValueEdit1)
        Me.PopupContainerControl1.Location = New System.Drawing.Point(44, 178)
        Me.PopupContainerControl1.Name = "PopupContainerControl1"
        Me.PopupContainerControl1.Size = New System.Drawing.Size(292, 102)
        Me.PopupContainerControl1.TabIndex = 11
        '
        'lblValueCaption
        '
        Me.lblValueCaption.Location = New System.Drawing.Point(13, 34)
        Me.lblValueCaption.Name = "lblValueCaption"
        Me.lblValueCaption.Size = New System.Drawing.Size(65, 13)
        Me.lblValueCaption.TabIndex = 8
        Me.lblValueCaption.Text = "Column Name"
        '
        'LabelControl2
        '
        Me.LabelControl2.Location = New System.Drawing.Point(13, 8)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(77, 13)
        Me.LabelControl2.TabIndex = 6
        Me.LabelControl2.Text = "Parameter Type"
        '
        'cmbParameterType
        '
        Me.cmbParameterType.Location = New System.Drawing.Point(96, 5)
        Me.cmbParameterType.Name = "cmbParameterType"
        Me.cmbParameterType.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cmbParameterType.Properties.ButtonsStyle = DevExpress.XtraEditors.Controls.BorderStyles.HotFlat
        Me.cmbParameterType.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.cmbParameterType.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.ImageComboBoxItem() {New DevExpress.XtraEditors.Controls.ImageComboBoxItem("DirectInput", 0, 0), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("Column", 1, 1), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("Variable", 2, 2)})
        Me.cmbParameterType.Properties.SmallImages = Me.ImageList1
        Me.cmbParameterType.Size = New System.Drawing.Size(120, 20)
        Me.cmbParameterType.TabIndex = 5
        '
        'cmdPopupEditCancel
        '
        Me.cmdPopupEditCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdPopupEditCancel.Location = New System.Drawing.Point(227, 79)
        Me.cmdPopupEditCancel.Name = "cmdPopupEditCancel"
        Me.cmdPopupEditCancel.Size = New System.Drawing.Size(53, 23)
        Me.cmdPopupEditCancel.TabIndex = 3
        Me.cmdPopupEditCancel.Text = "Cancel"
        '
        'cmdPopupEditOK
        '
        Me.cmdPopupEditOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdPopupEditOK.Location = New System.Drawing.Point(168, 79)
        Me.cmdPopupEditOK.Name = "cmdPopupEditOK"
        Me.cmdPopupEditOK.Size = New System.Drawing.Size(53, 23)
        Me.cmdPopupEditOK.TabIndex = 2
        Me.cmdPopupEditOK.Text = "OK"
        '
        'lstVariablsOrColumns
        '
        Me.lstVariablsOrColumns.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstVariablsOrColumns.Location = New System.Drawing.Point(96, 31)
        Me.lstVariablsOrColumns.Name = "lstVariablsOrColumns"
        Me.lstVariablsOrColumns.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.lstVariablsOrColumns.Properties.ButtonsStyle = DevExpress.XtraEditors.Controls.BorderStyles.HotFlat
        Me.lstVariablsOrColumns.Properties.SmallImages = Me.ImageList1
        Me.lstVariablsOrColumns.Size = New System.Drawing.Size(184, 20)
        Me.lstVariablsOrColumns.TabIndex = 7
        '
        'ValueEdit1
        '
        Me.ValueEdit1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.ValueEdit1.ErrorText = ""
        Me.ValueEdit1.Location = New System.Drawing.Point(96, 31)
        Me.ValueEdit1.Name = "ValueEdit1"
        Me.ValueEdit1.Size = New System.Drawing.Size(184, 42)
        Me.ValueEdit1.TabIndex = 4
        Me.ValueEdit1.UseRadioForBoolean = False
        '
        'lblParameters
        '
        Me.lblParameters.Location = New System.Drawing.Point(3, 55)
        Me.lblParameters.Name = "lblParameters"
        Me.lblParameters.Size = New System.Drawing.Size(55, 13)
        Me.lblParameters.TabIndex = 9
        Me.lblParameters.Text = "Parameters"
        '
        'cmbAction
        '
        Me.cmbAction.AllowHtmlTextInToolTip = DevExpress.Utils.DefaultBoolean.[True]
        Me.cmbAction.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbAction.Location = New System.Drawing.Point(77, 3)
        Me.cmbAction.Name = "cmbAction"
        Me.cmbAction.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cmbAction.Properties.ButtonsStyle = DevExpress.XtraEditors.Controls.BorderStyles.HotFlat
        Me.cmbAction.Properties.NullText = "<Select Action>"
        Me.cmbAction.Size = New System.Drawing.Size(444, 20)
        Me.cmbAction.TabIndex = 8
        Me.cmbAction.ToolTipIconType = DevExpress.Utils.ToolTipIconType.Warning
        Me.cmbAction.ToolTipTitle = "Action Help"
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(3, 6)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(30, 13)
        Me.LabelControl1.TabIndex = 7
        Me.LabelControl1.Text = "Action"
        '
        'SplitContainerControl1
        '
        Me.SplitContainerControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SplitContainerControl1.FixedPanel = DevExpress.XtraEditors.SplitFixedPanel.Panel2
        Me.SplitContainerControl1.Horizontal = False
        Me.SplitContainerControl1.Location = New System.Drawing.Point(77, 55)
        Me.SplitContainerControl1.Name = "SplitContainerControl1"
        '
        'SplitContainerControl1.Panel1
        '
        Me.SplitContainerControl1.Panel1.Controls.Add(Me.LabelControl3)
        Me.SplitContainerControl1.Panel1.Controls.Add(Me.GridControl2)
        Me.SplitContainerControl1.Panel1.Text = "Panel1"
        '
        'SplitContainerControl1.Panel2
        '
        Me.SplitContainerControl1.Panel2.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.[Default]
        Me.SplitContainerControl1.Panel2.Controls.Add(Me.cmdView)
        Me.SplitContainerControl1.Panel2.Controls.Add(Me.lblPropInfo)
        Me.SplitContainerControl1.Panel2.Text = "Panel2"
        Me.SplitContainerControl1.Size = New System.Drawing.Size(444, 239)
        Me.SplitContainerControl1.SplitterPosition = 60
        Me.SplitContainerControl1.TabIndex = 12
        Me.SplitContainerControl1.Text = "SplitContainerControl1"
        '
        'LabelControl3
        '
        Me.LabelControl3.Location = New System.Drawing.Point(-67, -2)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(30, 13)
        Me.LabelControl3.TabIndex = 13
        Me.LabelControl3.Text = "Action"
        '
        'cmdView
        '
        Me.cmdView.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdView.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.HotFlat
        Me.cmdView.Location = New System.Drawing.Point(421, 1)
        Me.cmdView.Name = "cmdView"
        Me.cmdView.Size = New System.Drawing.Size(18, 17)
        Me.cmdView.TabIndex = 1
        Me.cmdView.Text = "..."
        '
        'lblPropInfo
        '
        Me.lblPropInfo.AllowHtmlString = True
        Me.lblPropInfo.Appearance.BackColor = System.Drawing.SystemColors.Info
        Me.lblPropInfo.Appearance.Options.UseBackColor = True
        Me.lblPropInfo.Appearance.Options.UseTextOptions = True
        Me.lblPropInfo.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Top
        Me.lblPropInfo.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.lblPropInfo.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblPropInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblPropInfo.Location = New System.Drawing.Point(0, 0)
        Me.lblPropInfo.Name = "lblPropInfo"
        Me.lblPropInfo.Padding = New System.Windows.Forms.Padding(3)
        Me.lblPropInfo.Size = New System.Drawing.Size(440, 56)
        Me.lblPropInfo.TabIndex = 0
        Me.lblPropInfo.Text = "<b>Propert Name</b><br>Description"
        '
        'ColumnActionLookupEdit
        '
        Me.ColumnActionLookupEdit.AllowHtmlTextInToolTip = DevExpress.Utils.DefaultBoolean.[True]
        Me.ColumnActionLookupEdit.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ColumnActionLookupEdit.Location = New System.Drawing.Point(77, 29)
        Me.ColumnActionLookupEdit.Name = "ColumnActionLookupEdit"
        Me.ColumnActionLookupEdit.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ColumnActionLookupEdit.Properties.ButtonsStyle = DevExpress.XtraEditors.Controls.BorderStyles.HotFlat
        Me.ColumnActionLookupEdit.Properties.NullText = "<Select Output Action>"
        Me.ColumnActionLookupEdit.Size = New System.Drawing.Size(444, 20)
        Me.ColumnActionLookupEdit.TabIndex = 14
        Me.ColumnActionLookupEdit.ToolTipIconType = DevExpress.Utils.ToolTipIconType.Warning
        Me.ColumnActionLookupEdit.ToolTipTitle = "Column Action Help"
        '
        'LabelControl4
        '
        Me.LabelControl4.Location = New System.Drawing.Point(3, 32)
        Me.LabelControl4.Name = "LabelControl4"
        Me.LabelControl4.Size = New System.Drawing.Size(67, 13)
        Me.LabelControl4.TabIndex = 15
        Me.LabelControl4.Text = "Output Action"
        '
        'BaseDataCleansingActionPicker
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.LabelControl4)
        Me.Controls.Add(Me.ColumnActionLookupEdit)
        Me.Controls.Add(Me.PopupContainerControl1)
        Me.Controls.Add(Me.SplitContainerControl1)
        Me.Controls.Add(Me.lblParameters)
        Me.Controls.Add(Me.cmbAction)
        Me.Controls.Add(Me.LabelControl1)
        Me.Name = "BaseDataCleansingActionPicker"
        Me.Size = New System.Drawing.Size(524, 312)
        CType(Me.GridControl2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemParameterBindingType, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemParameterValue, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PopupContainerControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PopupContainerControl1.ResumeLayout(False)
        Me.PopupContainerControl1.PerformLayout()
        CType(Me.cmbParameterType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lstVariablsOrColumns.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmbAction.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SplitContainerControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainerControl1.ResumeLayout(False)
        CType(Me.ColumnActionLookupEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GridView2 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colParaName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colParaBindingType As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RepositoryItemParameterBindingType As DevExpress.XtraEditors.Repository.RepositoryItemImageComboBox
    Friend WithEvents colParaValue As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RepositoryItemParameterValue As DevExpress.XtraEditors.Repository.RepositoryItemPopupContainerEdit
    Friend WithEvents lblParameters As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents cmdPopupEditCancel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents cmdPopupEditOK As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ValueEdit1 As ValueEdit
    Friend WithEvents SplitContainerControl1 As DevExpress.XtraEditors.SplitContainerControl
    Friend WithEvents lblPropInfo As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents cmbParameterType As DevExpress.XtraEditors.ImageComboBoxEdit
    Friend WithEvents lblValueCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lstVariablsOrColumns As DevExpress.XtraEditors.ImageComboBoxEdit
    Private WithEvents GridControl2 As DevExpress.XtraGrid.GridControl
    Private WithEvents cmbAction As DevExpress.XtraEditors.LookUpEdit
    Private WithEvents PopupContainerControl1 As DevExpress.XtraEditors.PopupContainerControl
    Friend WithEvents cmdView As DevExpress.XtraEditors.SimpleButton
    Private WithEvents ColumnActionLookupEdit As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl4 As DevExpress.XtraEditors.LabelControl

End Class
End Namespace
