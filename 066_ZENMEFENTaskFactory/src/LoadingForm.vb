''' <summary>
''' The splash window that BaseForm.ShowLoading shows while an editor loads.
''' </summary>
Public Class LoadingForm
    Inherits System.Windows.Forms.Form

    Private ReadOnly _label As New System.Windows.Forms.Label()

    Public Sub New()
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.ShowInTaskbar = False
        Me.Size = New System.Drawing.Size(300, 60)
        _label.Dock = System.Windows.Forms.DockStyle.Fill
        _label.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        _label.Text = "Loading Task Factory..."
        Me.Controls.Add(_label)
    End Sub

    Public Sub SetLabelText(ByVal text As String)
        _label.Text = text
    End Sub
End Class
