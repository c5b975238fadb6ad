Imports System.Text.RegularExpressions

''' <summary>
''' Shows a message in a read-only text box so that the user can select and copy it. With StripHTML
''' (the default) the HTML tags of the message are removed.
''' </summary>
Public Class CopyMessageForm
    Inherits System.Windows.Forms.Form

    Private ReadOnly _textBox As New System.Windows.Forms.TextBox()
    Private ReadOnly _closeButton As New System.Windows.Forms.Button()

    Public Property StripHTML As Boolean = True

    Public Sub New()
        Me.Text = "Message"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Size = New System.Drawing.Size(500, 350)
        _textBox.Multiline = True
        _textBox.ReadOnly = True
        _textBox.ScrollBars = System.Windows.Forms.ScrollBars.Both
        _textBox.Dock = System.Windows.Forms.DockStyle.Fill
        _closeButton.Text = "Close"
        _closeButton.Dock = System.Windows.Forms.DockStyle.Bottom
        _closeButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Controls.Add(_textBox)
        Me.Controls.Add(_closeButton)
        Me.AcceptButton = _closeButton
    End Sub

    Public Property Message As String
        Get
            Return _textBox.Text
        End Get
        Set(ByVal value As String)
            Dim text As String = If(value, String.Empty)
            If StripHTML Then
                text = Regex.Replace(text, "<br\s*/?>", vbCrLf, RegexOptions.IgnoreCase)
                text = Regex.Replace(text, "<[^>]+>", String.Empty)
            End If
            _textBox.Text = text.Replace(vbCrLf, vbLf).Replace(vbLf, vbCrLf)
        End Set
    End Property
End Class
