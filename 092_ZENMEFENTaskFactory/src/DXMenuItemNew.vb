Imports DevExpress.Utils.Menu
Public Class DXMenuItemNew
    Inherits DXMenuItem

    Private WithEvents menuItem As DXMenuItem

    Public Property Caption() As String
        Get
            ' The wrapped item's Tag must be Nothing or convertible to Integer. Nothing becomes 0
            ' and falls back to the wrapped item's caption.
            Return If(CInt(menuItem.Tag) = 14, "Is Null", If(CInt(menuItem.Tag) = 15, "Is Not Null", menuItem.Caption))
        End Get
        Set(ByVal value As String)
            menuItem.Caption = value
        End Set
    End Property

    Public Sub New(ByVal baseComponent As DXMenuItem)
        menuItem = baseComponent
    End Sub

    ''' <summary>
    ''' Image, like Caption, reads and writes the wrapped item.
    ''' </summary>
    Public Property Image() As Image
        Get
            Return menuItem.Image
        End Get
        Set(ByVal value As Image)
            menuItem.Image = value
        End Set
    End Property

    Private Sub menuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuItem.Click

    End Sub
End Class
