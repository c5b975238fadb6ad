Imports System.Text.RegularExpressions

''' <summary>
''' Shows a message in a read-only text box so that the user can select and copy it. With StripHTML
''' (the default) the HTML tags of the message are removed.
''' </summary>
Public Class CopyMessageForm
    Inherits System.Windows.Forms.Form

    ' The memo the expression editors reach as MemoEdit1 (to make it editable).
    Friend ReadOnly MemoEdit1 As New DevExpress.XtraEditors.MemoEdit()
    Private ReadOnly _closeButton As New System.Windows.Forms.Button()

    Public Property StripHTML As Boolean = True

    Public Sub New()
        Me.Text = "Message"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Size = New System.Drawing.Size(500, 350)
        MemoEdit1.Properties.ReadOnly = True
        MemoEdit1.Dock = System.Windows.Forms.DockStyle.Fill
        _closeButton.Text = "Close"
        _closeButton.Dock = System.Windows.Forms.DockStyle.Bottom
        _closeButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Controls.Add(MemoEdit1)
        Me.Controls.Add(_closeButton)
        Me.AcceptButton = _closeButton
    End Sub

    Public Property Message As String
        Get
            Return MemoEdit1.Text
        End Get
        Set(ByVal value As String)
            Dim text As String = If(value, String.Empty)
            If StripHTML Then
                text = Regex.Replace(text, "<br\s*/?>", vbCrLf, RegexOptions.IgnoreCase)
                text = Regex.Replace(text, "<[^>]+>", String.Empty)
            End If
            MemoEdit1.Text = text.Replace(vbCrLf, vbLf).Replace(vbLf, vbCrLf)
        End Set
    End Property
End Class
