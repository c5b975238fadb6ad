Imports Microsoft.SqlServer.Dts.Runtime

Namespace AdvancedExecutePackageTask.UI
''' <summary>
''' Dialog that loads a server's SSIS package store into a tree and hands back the chosen package's
''' tree path through packagePath.
''' </summary>
Public Class SSISServerBrowser
    ''' <summary>
    ''' Holds the path passed in at construction until OK replaces it with the selected node's path;
    ''' Cancel leaves it as it was.
    ''' </summary>
    Private pkgPath As String
    Public ReadOnly Property packagePath As String
        Get
            Return pkgPath
        End Get
    End Property
    Public Sub New()
        InitializeComponent()
    End Sub
    Public Sub New(ByVal connection As String)
        InitializeComponent()
        pkgPath = connection
        ' The server name is the text before the first backslash, so "SRV\MSDB\Pkg" gives "SRV"; a
        ' path with no backslash makes IndexOf return -1 and Substring throw.
        Dim serverName As String = pkgPath.Substring(0, pkgPath.IndexOf("\"))
        txtServerName.Text = serverName
        Dim expectedFullPath As String = pkgPath
        ' Calls the click handler directly so the tree is filled before searching. Node keys are
        ' built to equal their FullPath, so Find with the full path at every depth locates the
        ' stored package node.
        btnConnect_Click(Me, Nothing)
        Dim foundNodes As TreeNode() = treeView1.Nodes.Find(expectedFullPath, True)
        If foundNodes.Length > 0 Then
            treeView1.SelectedNode = foundNodes(0)
        End If
    End Sub
    Private Sub SSISServerBrowser_Load(ByVal sender As Object, ByVal e As EventArgs)
    End Sub
    ''' <summary>
    ''' Walks the store recursively. Entries with a VersionGUID are packages and get image 1. All
    ''' other entries are folders and get image 2, and their contents are fetched and added beneath
    ''' them.
    ''' </summary>
    Private Sub AddPackagesToTree(ByVal pkgInfos As PackageInfos, ByVal node As TreeNode, ByVal app As Microsoft.SqlServer.Dts.Runtime.Application)
        Try
            Dim pkgs As PackageInfoEnumerator = pkgInfos.GetEnumerator
            While pkgs.MoveNext
                Dim pkg As PackageInfo = pkgs.Current
                If Not pkg.VersionGUID Is Nothing Then
                    node.Nodes.Add(node.FullPath & "\" & pkg.Name, pkg.Name, 1, 1)
                Else
                    Dim tnode As TreeNode = node.Nodes.Add(node.FullPath & "\" & pkg.Name, _
                                                pkg.Name, 2, 2)

                    ' This check runs only for folders, so a matching folder is selected as the
                    ' tree loads; packages are selected by the constructor after loading.
                    If node.FullPath & "\" & pkg.Name = packagePath Then
                        treeView1.SelectedNode = tnode
                    End If
                    Dim pathInfo As String = tnode.FullPath
                    ' Turns the tree path into a store path. For server "SRV" and node
                    ' "SRV\MSDB\Sub", the substring gives "\MSDB\Sub", prefixing gives
                    ' "/\MSDB\Sub", the slash swap gives "//MSDB/Sub", and collapsing gives
                    ' "/MSDB/Sub".
                    pathInfo = "/" & pathInfo.Substring(txtServerName.Text.Length)
                    pathInfo = pathInfo.Replace("\", "/")
                    pathInfo = pathInfo.Replace("//", "/")
                    Dim pi1 As PackageInfos = app.GetDtsServerPackageInfos(pathInfo, txtServerName.Text)
                    AddPackagesToTree(pi1, tnode, app)
                End If
            End While
        Catch ex As Exception
            ' A failure at any depth ends only that level's loop; nodes already added stay in the
            ' tree.
            MessageHandler.ShowMessage("Could not retrieve packages from server. Error was " & ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        End Try
    End Sub
    Private Sub btnConnect_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If txtServerName.Text <> "" Then
                Dim app As New Microsoft.SqlServer.Dts.Runtime.Application
                Dim pi As PackageInfos = app.GetDtsServerPackageInfos("/", txtServerName.Text)
                ' The tree is cleared only after the root query succeeds, so a failed connect
                ' keeps the previous tree.
                treeView1.Nodes.Clear()
                Dim initNode As TreeNode = treeView1.Nodes.Add(txtServerName.Text, _
                                            txtServerName.Text, 0, 0)
                AddPackagesToTree(pi, initNode, app)
            End If
        Catch ex As Exception
            MessageHandler.ShowMessage("Could not connect to server. Error was " & ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        End Try
    End Sub
    Private Sub okButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' SelectedNode is set here because OK is enabled only while a package node is selected.
        pkgPath = treeView1.SelectedNode.FullPath
        Me.Close()
    End Sub
    Private Sub cancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.Close()
    End Sub
    Private Sub treeView1_AfterSelect(ByVal sender As Object, ByVal e As TreeViewEventArgs)
        ' Image index 1 marks package nodes, so only packages can be confirmed; selecting a folder
        ' or the server disables OK.
        If treeView1.SelectedNode.ImageIndex = 1 Then
            pkgPathTxt.Text = treeView1.SelectedNode.FullPath
            okButton.Enabled = True
        Else
            pkgPathTxt.Text = ""
            okButton.Enabled = False
        End If
    End Sub
End Class
End Namespace
