''' <summary>
''' Event data carrying the TreeNode given to the constructor.
''' </summary>
Public Class NodeClickArgs : Inherits EventArgs
    Public Node As TreeNode
    Sub New(nd As TreeNode)
        Node = nd
    End Sub
End Class
