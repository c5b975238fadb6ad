Namespace AdvancedExecutePackageTask.UI
Partial Class SSISServerBrowser
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer = Nothing

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Me.treeView1 = New System.Windows.Forms.TreeView()
        Me.txtServerName = New System.Windows.Forms.TextBox()
        Me.btnConnect = New System.Windows.Forms.Button()
        Me.okButton = New System.Windows.Forms.Button()
        Me.cancelButton = New System.Windows.Forms.Button()
        Me.pkgPathTxt = New System.Windows.Forms.TextBox()
        Me.label1 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'treeView1
        '
        Me.treeView1.Location = New System.Drawing.Point(12, 45)
        Me.treeView1.Name = "treeView1"
        Me.treeView1.Size = New System.Drawing.Size(259, 197)
        Me.treeView1.TabIndex = 0
        AddHandler Me.treeView1.AfterSelect, New System.Windows.Forms.TreeViewEventHandler(AddressOf Me.treeView1_AfterSelect)
        '
        'txtServerName
        '
        Me.txtServerName.Location = New System.Drawing.Point(87, 12)
        Me.txtServerName.Name = "txtServerName"
        Me.txtServerName.Size = New System.Drawing.Size(116, 20)
        Me.txtServerName.TabIndex = 1
        '
        'btnConnect
        '
        Me.btnConnect.Location = New System.Drawing.Point(209, 12)
        Me.btnConnect.Name = "btnConnect"
        Me.btnConnect.Size = New System.Drawing.Size(61, 23)
        Me.btnConnect.TabIndex = 2
        Me.btnConnect.Text = "&Connect"
        Me.btnConnect.UseVisualStyleBackColor = True
        AddHandler Me.btnConnect.Click, New System.EventHandler(AddressOf Me.btnConnect_Click)
        '
        'okButton
        '
        Me.okButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.okButton.Enabled = False
        Me.okButton.Location = New System.Drawing.Point(13, 272)
        Me.okButton.Name = "okButton"
        Me.okButton.Size = New System.Drawing.Size(72, 27)
        Me.okButton.TabIndex = 3
        Me.okButton.Text = "&Ok"
        Me.okButton.UseVisualStyleBackColor = True
        AddHandler Me.okButton.Click, New System.EventHandler(AddressOf Me.okButton_Click)
        '
        'cancelButton
        '
        Me.cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cancelButton.Location = New System.Drawing.Point(95, 272)
        Me.cancelButton.Name = "cancelButton"
        Me.cancelButton.Size = New System.Drawing.Size(77, 27)
        Me.cancelButton.TabIndex = 4
        Me.cancelButton.Text = "&Cancel"
        Me.cancelButton.UseVisualStyleBackColor = True
        AddHandler Me.cancelButton.Click, New System.EventHandler(AddressOf Me.cancelButton_Click)
        '
        'pkgPathTxt
        '
        Me.pkgPathTxt.Enabled = False
        Me.pkgPathTxt.Location = New System.Drawing.Point(12, 246)
        Me.pkgPathTxt.Name = "pkgPathTxt"
        Me.pkgPathTxt.Size = New System.Drawing.Size(258, 20)
        Me.pkgPathTxt.TabIndex = 5
        '
        'label1
        '
        Me.label1.AutoSize = True
        Me.label1.Location = New System.Drawing.Point(12, 12)
        Me.label1.Name = "label1"
        Me.label1.Size = New System.Drawing.Size(69, 13)
        Me.label1.TabIndex = 6
        Me.label1.Text = "Server Name"
        '
        'SSISServerBrowser
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(284, 303)
        Me.Controls.Add(Me.label1)
        Me.Controls.Add(Me.pkgPathTxt)
        Me.Controls.Add(Me.cancelButton)
        Me.Controls.Add(Me.okButton)
        Me.Controls.Add(Me.btnConnect)
        Me.Controls.Add(Me.txtServerName)
        Me.Controls.Add(Me.treeView1)
        Me.Name = "SSISServerBrowser"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Browse Server"
        AddHandler Me.Load, New System.EventHandler(AddressOf Me.SSISServerBrowser_Load)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private treeView1 As System.Windows.Forms.TreeView
    Private txtServerName As System.Windows.Forms.TextBox
    Private btnConnect As System.Windows.Forms.Button
    Private okButton As System.Windows.Forms.Button
    Private cancelButton As System.Windows.Forms.Button
    Private pkgPathTxt As System.Windows.Forms.TextBox
    Private label1 As System.Windows.Forms.Label
End Class
End Namespace
