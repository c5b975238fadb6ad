' Wraps an existing DevExpress menu item and forwards Caption and Image to it. Reading Caption
' replaces the text with "Is Null" when the wrapped item's Tag is 14, and with "Is Not Null" when
' it is 15.
Imports DevExpress.Utils.Menu

Public Class DXMenuItemNew
    Inherits DXMenuItem
    Public Sub New(ByVal baseComponent As DXMenuItem)
        menuItem = baseComponent
    End Sub

    Private WithEvents menuItem As DXMenuItem

    Public Overloads Property Caption() As String
        Get
            ' The Tag is converted before any comparison, so it must be Nothing or convertible to
            ' Integer. A Tag of Nothing converts to 0 and falls through to the wrapped caption.
            If CType(menuItem.Tag, Integer) = 14 Then
                Return "Is Null"
            ElseIf CType(menuItem.Tag, Integer) = 15 Then
                Return "Is Not Null"
            Else
                Return menuItem.Caption
            End If
        End Get
        Set(value As String)
            ' Only the getter substitutes text, so a value written here can be hidden again when
            ' Tag is 14 or 15.
            menuItem.Caption = value
        End Set
    End Property

    Public Overloads Property Image() As System.Drawing.Image
        Get
            Return menuItem.Image
        End Get
        Set(value As System.Drawing.Image)
            menuItem.Image = value
        End Set
    End Property

    Private Sub MenuItem_Click(sender As Object, e As EventArgs) Handles menuItem.Click

    End Sub
End Class
