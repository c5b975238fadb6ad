Namespace SharepointSource.UI
    ''' <summary>
    ''' Shows the rows that the SharePoint list returned for the preview, read only.
    ''' </summary>
    Public Class SharepointPreviewRows
        Inherits System.Windows.Forms.Form

        Private ReadOnly _grid As New System.Windows.Forms.DataGridView()

        Public Sub New(ByVal rows As DataTable)
            Me.Text = "Preview"
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
            Me.Size = New System.Drawing.Size(700, 450)
            _grid.Dock = System.Windows.Forms.DockStyle.Fill
            _grid.ReadOnly = True
            _grid.AllowUserToAddRows = False
            _grid.DataSource = rows
            Me.Controls.Add(_grid)
        End Sub
    End Class
End Namespace
