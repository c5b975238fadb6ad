<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ColumnBrowser
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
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
        Me.tvColumnsAndVars = New System.Windows.Forms.TreeView()
        Me.lblColInfo = New DevExpress.XtraEditors.LabelControl()
        Me.SuspendLayout()
        '
        'tvColumnsAndVars
        '
        Me.tvColumnsAndVars.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvColumnsAndVars.Location = New System.Drawing.Point(0, 0)
        Me.tvColumnsAndVars.Name = "tvColumnsAndVars"
        Me.tvColumnsAndVars.Size = New System.Drawing.Size(238, 204)
        Me.tvColumnsAndVars.TabIndex = 0
        '
        'lblColInfo
        '
        Me.lblColInfo.AllowHtmlString = True
        Me.lblColInfo.AllowHtmlTextInToolTip = DevExpress.Utils.DefaultBoolean.[True]
        Me.lblColInfo.Appearance.Options.UseTextOptions = True
        Me.lblColInfo.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        Me.lblColInfo.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.lblColInfo.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.lblColInfo.Location = New System.Drawing.Point(0, 204)
        Me.lblColInfo.Name = "lblColInfo"
        Me.lblColInfo.Padding = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblColInfo.Size = New System.Drawing.Size(238, 76)
        Me.lblColInfo.TabIndex = 2
        Me.lblColInfo.Text = "<b>Column:</b> " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "<b>Datatype:</b>" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "<b>Length:</b>  " & _
            "<b>Precions/Scale:</b> "
        '
        'ColumnBrowser
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.tvColumnsAndVars)
        Me.Controls.Add(Me.lblColInfo)
        Me.Name = "ColumnBrowser"
        Me.Size = New System.Drawing.Size(238, 280)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tvColumnsAndVars As System.Windows.Forms.TreeView
    Friend WithEvents lblColInfo As DevExpress.XtraEditors.LabelControl

End Class
