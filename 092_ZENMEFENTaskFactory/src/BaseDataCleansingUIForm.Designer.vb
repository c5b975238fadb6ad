Imports DevExpress.XtraEditors

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BaseDataCleansingUIForm
    Inherits ZENMEFEN.TaskFactory.BaseForm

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
        Me.InputColumnsGrid = New DevExpress.XtraGrid.GridControl
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView
        Me.InputColumnColumn = New DevExpress.XtraGrid.Columns.GridColumn
        Me.ActionColumn = New DevExpress.XtraGrid.Columns.GridColumn
        Me.RepositoryItemPopupContainerEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemPopupContainerEdit
        Me.PopupContainerControl1 = New DevExpress.XtraEditors.PopupContainerControl
        Me.BaseDataCleansingActionPicker1 = New ZENMEFEN.TaskFactory.DataCleansingTransform.UI.BaseDataCleansingActionPicker
        Me.cmdPopupEditCancel = New DevExpress.XtraEditors.SimpleButton
        Me.cmdPopupEditOK = New DevExpress.XtraEditors.SimpleButton
        Me.cmbErrorHandling = New DevExpress.XtraEditors.ComboBoxEdit
        Me.Label1 = New System.Windows.Forms.Label
        Me.Cancel_Button = New DevExpress.XtraEditors.SimpleButton
        Me.Save_Button = New DevExpress.XtraEditors.SimpleButton
        Me.ApplyActionComboBox = New DevExpress.XtraEditors.ComboBoxEdit
        Me.Label2 = New System.Windows.Forms.Label
        Me.ApplyButton = New DevExpress.XtraEditors.SimpleButton
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.InputColumnsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemPopupContainerEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PopupContainerControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PopupContainerControl1.SuspendLayout()
        CType(Me.cmbErrorHandling.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ApplyActionComboBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelControl1
        '
        Me.PanelControl1.Appearance.BackColor = System.Drawing.Color.White
        Me.PanelControl1.Appearance.Options.UseBackColor = True
        Me.PanelControl1.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Flat
        Me.PanelControl1.LookAndFeel.UseDefaultLookAndFeel = False
        Me.PanelControl1.Size = New System.Drawing.Size(722, 59)
        '
        'TaskNameLabel
        '
        Me.TaskNameLabel.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.TaskNameLabel.Appearance.Options.UseFont = True
        '
        'HelpPanel
        '
        Me.HelpPanel.EditionLinkUrl = ""
        Me.HelpPanel.Location = New System.Drawing.Point(0, 449)
        Me.HelpPanel.Size = New System.Drawing.Size(722, 74)
        '
        'IconPictureBox
        '
        Me.IconPictureBox.Location = New System.Drawing.Point(798, 5)
        '
        'InputColumnsGrid
        '
        Me.InputColumnsGrid.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.InputColumnsGrid.Location = New System.Drawing.Point(5, 29)
        Me.InputColumnsGrid.MainView = Me.GridView1
        Me.InputColumnsGrid.Name = "InputColumnsGrid"
        Me.InputColumnsGrid.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.RepositoryItemPopupContainerEdit1})
        Me.InputColumnsGrid.Size = New System.Drawing.Size(690, 289)
        Me.InputColumnsGrid.TabIndex = 21
        Me.InputColumnsGrid.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.InputColumnColumn, Me.ActionColumn})
        Me.GridView1.GridControl = Me.InputColumnsGrid
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsCustomization.AllowFilter = False
        Me.GridView1.OptionsView.ShowDetailButtons = False
        Me.GridView1.OptionsView.ShowGroupPanel = False
        Me.GridView1.OptionsView.ShowIndicator = False
        '
        'InputColumnColumn
        '
        Me.InputColumnColumn.Caption = "Input Column"
        Me.InputColumnColumn.FieldName = "Name"
        Me.InputColumnColumn.Name = "InputColumnColumn"
        Me.InputColumnColumn.OptionsColumn.AllowEdit = False
        Me.InputColumnColumn.OptionsColumn.ReadOnly = True
        Me.InputColumnColumn.Visible = True
        Me.InputColumnColumn.VisibleIndex = 0
        '
        'ActionColumn
        '
        Me.ActionColumn.Caption = "Choose Action"
        Me.ActionColumn.ColumnEdit = Me.RepositoryItemPopupContainerEdit1
        Me.ActionColumn.FieldName = "Action"
        Me.ActionColumn.Name = "ActionColumn"
        Me.ActionColumn.Visible = True
        Me.ActionColumn.VisibleIndex = 1
        '
        'RepositoryItemPopupContainerEdit1
        '
        Me.RepositoryItemPopupContainerEdit1.AutoHeight = False
        Me.RepositoryItemPopupContainerEdit1.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.RepositoryItemPopupContainerEdit1.CloseOnLostFocus = False
        Me.RepositoryItemPopupContainerEdit1.CloseOnOuterMouseClick = False
        Me.RepositoryItemPopupContainerEdit1.Name = "RepositoryItemPopupContainerEdit1"
        Me.RepositoryItemPopupContainerEdit1.PopupControl = Me.PopupContainerControl1
        '
        'PopupContainerControl1
        '
        Me.PopupContainerControl1.Controls.Add(Me.BaseDataCleansingActionPicker1)
        Me.PopupContainerControl1.Controls.Add(Me.cmdPopupEditCancel)
        Me.PopupContainerControl1.Controls.Add(Me.cmdPopupEditOK)
        Me.PopupContainerControl1.Location = New System.Drawing.Point(109, 65)
        Me.PopupContainerControl1.Name = "PopupContainerControl1"
        Me.PopupContainerControl1.Size = New System.Drawing.Size(533, 347)
        Me.PopupContainerControl1.TabIndex = 23
        '
        'BaseDataCleansingActionPicker1
        '
        Me.BaseDataCleansingActionPicker1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.BaseDataCleansingActionPicker1.Location = New System.Drawing.Point(3, 3)
        Me.BaseDataCleansingActionPicker1.Name = "BaseDataCleansingActionPicker1"
        Me.BaseDataCleansingActionPicker1.Size = New System.Drawing.Size(524, 312)
        Me.BaseDataCleansingActionPicker1.TabIndex = 6
        '
        'cmdPopupEditCancel
        '
        Me.cmdPopupEditCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdPopupEditCancel.Location = New System.Drawing.Point(474, 315)
        Me.cmdPopupEditCancel.Name = "cmdPopupEditCancel"
        Me.cmdPopupEditCancel.Size = New System.Drawing.Size(53, 23)
        Me.cmdPopupEditCancel.TabIndex = 5
        Me.cmdPopupEditCancel.Text = "Cancel"
        '
        'cmdPopupEditOK
        '
        Me.cmdPopupEditOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdPopupEditOK.Location = New System.Drawing.Point(415, 315)
        Me.cmdPopupEditOK.Name = "cmdPopupEditOK"
        Me.cmdPopupEditOK.Size = New System.Drawing.Size(53, 23)
        Me.cmdPopupEditOK.TabIndex = 4
        Me.cmdPopupEditOK.Text = "OK"
        '
        'cmbErrorHandling
        '
        Me.cmbErrorHandling.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmbErrorHandling.Location = New System.Drawing.Point(125, 423)
        Me.cmbErrorHandling.Name = "cmbErrorHandling"
        Me.cmbErrorHandling.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cmbErrorHandling.Properties.ButtonsStyle = DevExpress.XtraEditors.Controls.BorderStyles.HotFlat
        Me.cmbErrorHandling.Properties.Items.AddRange(New Object() {"Default", "Fail component", "Redirect row to error output", "Ignore failure"})
        Me.cmbErrorHandling.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.cmbErrorHandling.Size = New System.Drawing.Size(245, 20)
        Me.cmbErrorHandling.TabIndex = 39
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(11, 426)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(108, 13)
        Me.Label1.TabIndex = 38
        Me.Label1.Text = "How to handle errors"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(635, 420)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(75, 23)
        Me.Cancel_Button.TabIndex = 37
        Me.Cancel_Button.Text = "&Cancel"
        '
        'Save_Button
        '
        Me.Save_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Save_Button.Location = New System.Drawing.Point(554, 420)
        Me.Save_Button.Name = "Save_Button"
        Me.Save_Button.Size = New System.Drawing.Size(75, 23)
        Me.Save_Button.TabIndex = 36
        Me.Save_Button.Text = "&OK"
        '
        'ApplyActionComboBox
        '
        Me.ApplyActionComboBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ApplyActionComboBox.Location = New System.Drawing.Point(122, 327)
        Me.ApplyActionComboBox.Name = "ApplyActionComboBox"
        Me.ApplyActionComboBox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ApplyActionComboBox.Properties.ButtonsStyle = DevExpress.XtraEditors.Controls.BorderStyles.HotFlat
        Me.ApplyActionComboBox.Properties.Items.AddRange(New Object() {"All columns", "All columns without an action", "Columns with same datatype", "Columns with same datatype without an action"})
        Me.ApplyActionComboBox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ApplyActionComboBox.Size = New System.Drawing.Size(489, 20)
        Me.ApplyActionComboBox.TabIndex = 40
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(5, 330)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(111, 13)
        Me.Label2.TabIndex = 41
        Me.Label2.Text = "Apply Same Action To"
        '
        'ApplyButton
        '
        Me.ApplyButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ApplyButton.Location = New System.Drawing.Point(617, 324)
        Me.ApplyButton.Name = "ApplyButton"
        Me.ApplyButton.Size = New System.Drawing.Size(75, 23)
        Me.ApplyButton.TabIndex = 42
        Me.ApplyButton.Text = "Apply"
        '
        'GroupControl1
        '
        Me.GroupControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupControl1.Controls.Add(Me.Label2)
        Me.GroupControl1.Controls.Add(Me.ApplyButton)
        Me.GroupControl1.Controls.Add(Me.ApplyActionComboBox)
        Me.GroupControl1.Controls.Add(Me.InputColumnsGrid)
        Me.GroupControl1.Location = New System.Drawing.Point(12, 65)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(700, 352)
        Me.GroupControl1.TabIndex = 43
        Me.GroupControl1.Text = "Input Columns"
        '
        'BaseDataCleansingUIForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(722, 523)
        Me.Controls.Add(Me.cmbErrorHandling)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Cancel_Button)
        Me.Controls.Add(Me.Save_Button)
        Me.Controls.Add(Me.PopupContainerControl1)
        Me.Controls.Add(Me.GroupControl1)
        Me.MinimumSize = New System.Drawing.Size(730, 550)
        Me.Name = "BaseDataCleansingUIForm"
        Me.Text = "BaseDataCleansingUIForm"
        Me.Controls.SetChildIndex(Me.HelpPanel, 0)
        Me.Controls.SetChildIndex(Me.PanelControl1, 0)
        Me.Controls.SetChildIndex(Me.GroupControl1, 0)
        Me.Controls.SetChildIndex(Me.PopupContainerControl1, 0)
        Me.Controls.SetChildIndex(Me.Save_Button, 0)
        Me.Controls.SetChildIndex(Me.Cancel_Button, 0)
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.cmbErrorHandling, 0)
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        Me.PanelControl1.PerformLayout()
        CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.InputColumnsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemPopupContainerEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PopupContainerControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PopupContainerControl1.ResumeLayout(False)
        CType(Me.cmbErrorHandling.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ApplyActionComboBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        Me.GroupControl1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents InputColumnsGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents InputColumnColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ActionColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RepositoryItemPopupContainerEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemPopupContainerEdit
    Friend WithEvents cmdPopupEditCancel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents cmdPopupEditOK As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents PopupContainerControl1 As DevExpress.XtraEditors.PopupContainerControl
    Friend WithEvents cmbErrorHandling As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Cancel_Button As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents Save_Button As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BaseDataCleansingActionPicker1 As ZENMEFEN.TaskFactory.DataCleansingTransform.UI.BaseDataCleansingActionPicker
    Friend WithEvents ApplyActionComboBox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ApplyButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl

End Class
