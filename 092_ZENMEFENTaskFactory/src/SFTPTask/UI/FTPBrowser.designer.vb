Namespace SFTPTask.UI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FTPBrowser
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FTPBrowser))
        Me.BrowserImageList = New DevExpress.XtraEditors.ImageListBoxControl
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.CancelCloseButton = New DevExpress.XtraEditors.SimpleButton
        Me.OKButton = New DevExpress.XtraEditors.SimpleButton
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl
        CType(Me.BrowserImageList, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        Me.SuspendLayout()
        '
        'BrowserImageList
        '
        Me.BrowserImageList.ImageList = Me.ImageList1
        Me.BrowserImageList.Location = New System.Drawing.Point(5, 23)
        Me.BrowserImageList.Name = "BrowserImageList"
        Me.BrowserImageList.Size = New System.Drawing.Size(422, 221)
        Me.BrowserImageList.TabIndex = 0
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "File_icon.gif")
        Me.ImageList1.Images.SetKeyName(1, "folder_icon.png")
        '
        'CancelCloseButton
        '
        Me.CancelCloseButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelCloseButton.Location = New System.Drawing.Point(369, 267)
        Me.CancelCloseButton.Name = "CancelCloseButton"
        Me.CancelCloseButton.Size = New System.Drawing.Size(75, 23)
        Me.CancelCloseButton.TabIndex = 1
        Me.CancelCloseButton.Text = "&Cancel"
        '
        'OKButton
        '
        Me.OKButton.Location = New System.Drawing.Point(288, 267)
        Me.OKButton.Name = "OKButton"
        Me.OKButton.Size = New System.Drawing.Size(75, 23)
        Me.OKButton.TabIndex = 2
        Me.OKButton.Text = "OK"
        '
        'GroupControl1
        '
        Me.GroupControl1.Controls.Add(Me.BrowserImageList)
        Me.GroupControl1.Location = New System.Drawing.Point(12, 12)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(432, 249)
        Me.GroupControl1.TabIndex = 3
        Me.GroupControl1.Text = "GroupControl1"
        '
        'FTPBrowser
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(455, 298)
        Me.Controls.Add(Me.GroupControl1)
        Me.Controls.Add(Me.OKButton)
        Me.Controls.Add(Me.CancelCloseButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.Name = "FTPBrowser"
        Me.Text = "TF - FTP Browser"
        CType(Me.BrowserImageList, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents BrowserImageList As DevExpress.XtraEditors.ImageListBoxControl
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents CancelCloseButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents OKButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
End Class
End Namespace
