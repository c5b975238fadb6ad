Imports DevExpress.XtraEditors

Namespace AddressParseTransform.UI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AddressParseTransformForm
    Inherits ZENMEFEN.TaskFactory.BaseForm

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then components.Dispose()
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ColumnsSourceComboBox = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.Address1SourceComboBox = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.Address2SourceComboBox = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.CitySourceComboBox = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl()
        Me.StateSourceComboBox = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl()
        Me.PostalCodeSourceComboBox = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl6 = New DevExpress.XtraEditors.LabelControl()
        Me.IncludeHighQualityCheckbox = New DevExpress.XtraEditors.CheckEdit()
        Me.ReplaceNullTextCheckbox = New DevExpress.XtraEditors.CheckEdit()
        Me.NonParseableActionComboBox = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl9 = New DevExpress.XtraEditors.LabelControl()
        Me.OutputCaseComboBox = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl10 = New DevExpress.XtraEditors.LabelControl()
        Me.SaveButton = New DevExpress.XtraEditors.SimpleButton()
        Me.btnCancelButton = New DevExpress.XtraEditors.SimpleButton()
        Me.SuspendLayout()
        Me.LabelControl1.Location = New System.Drawing.Point(12, 73)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Text = "Address columns:"
        Me.Controls.Add(Me.LabelControl1)
        Me.ColumnsSourceComboBox.Location = New System.Drawing.Point(180, 70)
        Me.ColumnsSourceComboBox.Name = "ColumnsSourceComboBox"
        Me.ColumnsSourceComboBox.Size = New System.Drawing.Size(300, 20)
        Me.ColumnsSourceComboBox.TabIndex = 0
        Me.Controls.Add(Me.ColumnsSourceComboBox)
        Me.LabelControl2.Location = New System.Drawing.Point(12, 99)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Text = "Address (line 1):"
        Me.Controls.Add(Me.LabelControl2)
        Me.Address1SourceComboBox.Location = New System.Drawing.Point(180, 96)
        Me.Address1SourceComboBox.Name = "Address1SourceComboBox"
        Me.Address1SourceComboBox.Size = New System.Drawing.Size(300, 20)
        Me.Address1SourceComboBox.TabIndex = 1
        Me.Controls.Add(Me.Address1SourceComboBox)
        Me.LabelControl3.Location = New System.Drawing.Point(12, 125)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Text = "Address line 2:"
        Me.Controls.Add(Me.LabelControl3)
        Me.Address2SourceComboBox.Location = New System.Drawing.Point(180, 122)
        Me.Address2SourceComboBox.Name = "Address2SourceComboBox"
        Me.Address2SourceComboBox.Size = New System.Drawing.Size(300, 20)
        Me.Address2SourceComboBox.TabIndex = 2
        Me.Controls.Add(Me.Address2SourceComboBox)
        Me.LabelControl4.Location = New System.Drawing.Point(12, 151)
        Me.LabelControl4.Name = "LabelControl4"
        Me.LabelControl4.Text = "City:"
        Me.Controls.Add(Me.LabelControl4)
        Me.CitySourceComboBox.Location = New System.Drawing.Point(180, 148)
        Me.CitySourceComboBox.Name = "CitySourceComboBox"
        Me.CitySourceComboBox.Size = New System.Drawing.Size(300, 20)
        Me.CitySourceComboBox.TabIndex = 3
        Me.Controls.Add(Me.CitySourceComboBox)
        Me.LabelControl5.Location = New System.Drawing.Point(12, 177)
        Me.LabelControl5.Name = "LabelControl5"
        Me.LabelControl5.Text = "State:"
        Me.Controls.Add(Me.LabelControl5)
        Me.StateSourceComboBox.Location = New System.Drawing.Point(180, 174)
        Me.StateSourceComboBox.Name = "StateSourceComboBox"
        Me.StateSourceComboBox.Size = New System.Drawing.Size(300, 20)
        Me.StateSourceComboBox.TabIndex = 4
        Me.Controls.Add(Me.StateSourceComboBox)
        Me.LabelControl6.Location = New System.Drawing.Point(12, 203)
        Me.LabelControl6.Name = "LabelControl6"
        Me.LabelControl6.Text = "Postal code:"
        Me.Controls.Add(Me.LabelControl6)
        Me.PostalCodeSourceComboBox.Location = New System.Drawing.Point(180, 200)
        Me.PostalCodeSourceComboBox.Name = "PostalCodeSourceComboBox"
        Me.PostalCodeSourceComboBox.Size = New System.Drawing.Size(300, 20)
        Me.PostalCodeSourceComboBox.TabIndex = 5
        Me.Controls.Add(Me.PostalCodeSourceComboBox)
        Me.IncludeHighQualityCheckbox.Location = New System.Drawing.Point(180, 226)
        Me.IncludeHighQualityCheckbox.Name = "IncludeHighQualityCheckbox"
        Me.IncludeHighQualityCheckbox.Size = New System.Drawing.Size(300, 20)
        Me.IncludeHighQualityCheckbox.Properties.Caption = "Include only high quality addresses"
        Me.IncludeHighQualityCheckbox.TabIndex = 6
        Me.Controls.Add(Me.IncludeHighQualityCheckbox)
        Me.ReplaceNullTextCheckbox.Location = New System.Drawing.Point(180, 252)
        Me.ReplaceNullTextCheckbox.Name = "ReplaceNullTextCheckbox"
        Me.ReplaceNullTextCheckbox.Size = New System.Drawing.Size(300, 20)
        Me.ReplaceNullTextCheckbox.Properties.Caption = "Replace NULL text"
        Me.ReplaceNullTextCheckbox.TabIndex = 7
        Me.Controls.Add(Me.ReplaceNullTextCheckbox)
        Me.LabelControl9.Location = New System.Drawing.Point(12, 281)
        Me.LabelControl9.Name = "LabelControl9"
        Me.LabelControl9.Text = "Addresses not parsed:"
        Me.Controls.Add(Me.LabelControl9)
        Me.NonParseableActionComboBox.Location = New System.Drawing.Point(180, 278)
        Me.NonParseableActionComboBox.Name = "NonParseableActionComboBox"
        Me.NonParseableActionComboBox.Size = New System.Drawing.Size(300, 20)
        Me.NonParseableActionComboBox.TabIndex = 8
        Me.Controls.Add(Me.NonParseableActionComboBox)
        Me.LabelControl10.Location = New System.Drawing.Point(12, 307)
        Me.LabelControl10.Name = "LabelControl10"
        Me.LabelControl10.Text = "Output case:"
        Me.Controls.Add(Me.LabelControl10)
        Me.OutputCaseComboBox.Location = New System.Drawing.Point(180, 304)
        Me.OutputCaseComboBox.Name = "OutputCaseComboBox"
        Me.OutputCaseComboBox.Size = New System.Drawing.Size(300, 20)
        Me.OutputCaseComboBox.TabIndex = 9
        Me.Controls.Add(Me.OutputCaseComboBox)
        Me.SaveButton.Location = New System.Drawing.Point(413, 336)
        Me.SaveButton.Name = "SaveButton"
        Me.SaveButton.Size = New System.Drawing.Size(75, 23)
        Me.SaveButton.Text = "&OK"
        Me.Controls.Add(Me.SaveButton)
        Me.btnCancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancelButton.Location = New System.Drawing.Point(494, 336)
        Me.btnCancelButton.Name = "btnCancelButton"
        Me.btnCancelButton.Size = New System.Drawing.Size(75, 23)
        Me.btnCancelButton.Text = "&Cancel"
        Me.Controls.Add(Me.btnCancelButton)
        Me.ClientSize = New System.Drawing.Size(586, 440)
        Me.Name = "AddressParseTransformForm"
        Me.Text = "TF - Address Parse Transform"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents ColumnsSourceComboBox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Address1SourceComboBox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Address2SourceComboBox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CitySourceComboBox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl4 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents StateSourceComboBox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl5 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PostalCodeSourceComboBox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl6 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents IncludeHighQualityCheckbox As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents ReplaceNullTextCheckbox As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents NonParseableActionComboBox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl9 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents OutputCaseComboBox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl10 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SaveButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnCancelButton As DevExpress.XtraEditors.SimpleButton
End Class
End Namespace
