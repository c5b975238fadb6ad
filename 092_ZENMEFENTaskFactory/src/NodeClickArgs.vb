''' <summary>
''' This class is the eventargs class for treeView Nodesclick Event.
''' </summary>
Public Class NodeClickArgs
    Inherits EventArgs
    ''' <summary>
    ''' Holds the clicked tree node; handlers read or replace it directly.
    ''' </summary>
    Public Node As TreeNode

    Public Sub New(ByVal nd As TreeNode)
        Node = nd
    End Sub
End Class
