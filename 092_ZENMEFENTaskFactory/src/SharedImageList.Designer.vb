<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SharedImageList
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SharedImageList))
        Me.ImageList_16x16 = New System.Windows.Forms.ImageList(Me.components)
        Me.SuspendLayout()
        '
        'ImageList_16x16
        '
        Me.ImageList_16x16.ImageStream = CType(resources.GetObject("ImageList_16x16.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList_16x16.TransparentColor = System.Drawing.Color.Silver
        Me.ImageList_16x16.Images.SetKeyName(0, "")
        Me.ImageList_16x16.Images.SetKeyName(1, "")
        Me.ImageList_16x16.Images.SetKeyName(2, "")
        Me.ImageList_16x16.Images.SetKeyName(3, "")
        Me.ImageList_16x16.Images.SetKeyName(4, "")
        Me.ImageList_16x16.Images.SetKeyName(5, "")
        Me.ImageList_16x16.Images.SetKeyName(6, "")
        Me.ImageList_16x16.Images.SetKeyName(7, "")
        Me.ImageList_16x16.Images.SetKeyName(8, "")
        Me.ImageList_16x16.Images.SetKeyName(9, "")
        Me.ImageList_16x16.Images.SetKeyName(10, "")
        Me.ImageList_16x16.Images.SetKeyName(11, "")
        Me.ImageList_16x16.Images.SetKeyName(12, "")
        Me.ImageList_16x16.Images.SetKeyName(13, "")
        Me.ImageList_16x16.Images.SetKeyName(14, "")
        Me.ImageList_16x16.Images.SetKeyName(15, "")
        Me.ImageList_16x16.Images.SetKeyName(16, "")
        Me.ImageList_16x16.Images.SetKeyName(17, "")
        Me.ImageList_16x16.Images.SetKeyName(18, "")
        Me.ImageList_16x16.Images.SetKeyName(19, "")
        Me.ImageList_16x16.Images.SetKeyName(20, "")
        Me.ImageList_16x16.Images.SetKeyName(21, "")
        Me.ImageList_16x16.Images.SetKeyName(22, "")
        Me.ImageList_16x16.Images.SetKeyName(23, "")
        Me.ImageList_16x16.Images.SetKeyName(24, "")
        Me.ImageList_16x16.Images.SetKeyName(25, "")
        Me.ImageList_16x16.Images.SetKeyName(26, "")
        Me.ImageList_16x16.Images.SetKeyName(27, "")
        Me.ImageList_16x16.Images.SetKeyName(28, "")
        Me.ImageList_16x16.Images.SetKeyName(29, "icon-ordered-list.gif")
        Me.ImageList_16x16.Images.SetKeyName(30, "icon-bullet-list.gif")
        Me.ImageList_16x16.Images.SetKeyName(31, "icon-image.gif")
        Me.ImageList_16x16.Images.SetKeyName(32, "icon-add-link.gif")
        Me.ImageList_16x16.Images.SetKeyName(33, "font-x-generic.png")
        Me.ImageList_16x16.Images.SetKeyName(34, "variable")
        Me.ImageList_16x16.Images.SetKeyName(35, "closedfolder")
        Me.ImageList_16x16.Images.SetKeyName(36, "openfolder")
        Me.ImageList_16x16.Images.SetKeyName(37, "sysvariable")
        Me.ImageList_16x16.Images.SetKeyName(38, "column")
        Me.ImageList_16x16.Images.SetKeyName(39, "function")
        Me.ImageList_16x16.Images.SetKeyName(40, "column_used")
        Me.ImageList_16x16.Images.SetKeyName(41, "column_v")
        Me.ImageList_16x16.Images.SetKeyName(42, "column_v_used")
        Me.ImageList_16x16.Images.SetKeyName(43, "delete")
        Me.ImageList_16x16.Images.SetKeyName(44, "font_big")
        Me.ImageList_16x16.Images.SetKeyName(45, "font_small")
        Me.ImageList_16x16.Images.SetKeyName(46, "connection")
        Me.ImageList_16x16.Images.SetKeyName(47, "parameter_in")
        Me.ImageList_16x16.Images.SetKeyName(48, "parameter_in_used")
        Me.ImageList_16x16.Images.SetKeyName(49, "bracket")
        Me.ImageList_16x16.Images.SetKeyName(50, "bracket_used")
        '
        'SharedImageList
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Name = "SharedImageList"
        Me.Size = New System.Drawing.Size(136, 57)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents ImageList_16x16 As System.Windows.Forms.ImageList

End Class
