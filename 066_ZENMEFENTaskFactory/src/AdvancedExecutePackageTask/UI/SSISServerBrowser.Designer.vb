Namespace AdvancedExecutePackageTask.UI
Partial Class SSISServerBrowser

    Private components As System.ComponentModel.IContainer = Nothing

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If components IsNot Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#Region "Windows Form Designer generated code"

    Private Sub InitializeComponent()
        Me.treeView1 = New System.Windows.Forms.TreeView()
        Me.txtServerName = New System.Windows.Forms.TextBox()
        Me.btnConnect = New System.Windows.Forms.Button()
        Me.okButton = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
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
        AddHandler Me.treeView1.AfterSelect, AddressOf treeView1_AfterSelect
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
        AddHandler Me.btnConnect.Click, AddressOf btnConnect_Click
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
        AddHandler Me.okButton.Click, AddressOf okButton_Click
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(95, 272)
        Me.btnCancel.Name = "cancelButton"
        Me.btnCancel.Size = New System.Drawing.Size(77, 27)
        Me.btnCancel.TabIndex = 4
        Me.btnCancel.Text = "&Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        AddHandler Me.btnCancel.Click, AddressOf btnCancel_Click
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
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.okButton)
        Me.Controls.Add(Me.btnConnect)
        Me.Controls.Add(Me.txtServerName)
        Me.Controls.Add(Me.treeView1)
        Me.Name = "SSISServerBrowser"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Browse Server"
        AddHandler Me.Load, AddressOf SSISServerBrowser_Load
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region

    Private treeView1 As System.Windows.Forms.TreeView
    Private txtServerName As System.Windows.Forms.TextBox
    Private btnConnect As System.Windows.Forms.Button
    Private okButton As System.Windows.Forms.Button
    Private btnCancel As System.Windows.Forms.Button
    Private pkgPathTxt As System.Windows.Forms.TextBox
    Private label1 As System.Windows.Forms.Label
End Class
End Namespace
