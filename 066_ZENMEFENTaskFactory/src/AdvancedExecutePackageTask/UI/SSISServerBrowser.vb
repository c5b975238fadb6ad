' Lets the user browse the SSIS packages stored on a server and pick one. Connecting asks the
' server for its root folder's contents. process then walks those contents recursively, adding
' packages and folders as tree nodes keyed by their full backslash paths and querying each
' folder's own contents. Selecting a package node enables OK, which stores the chosen node's path
' for packagePath. The constructor that takes a path fills the tree at once and preselects that
' path.
Imports System
Imports System.ComponentModel
Imports System.Windows.Forms
Imports Microsoft.SqlServer.Dts.Runtime

Namespace AdvancedExecutePackageTask.UI
Partial Public Class SSISServerBrowser : Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds the path passed in at construction, and after OK the path of the chosen node;
    ''' packagePath returns it.
    ''' </summary>
    Private fullServer As String

    Public ReadOnly Property packagePath As String
        Get
            Return fullServer
        End Get
    End Property
    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub New(ByVal connection As String)
        InitializeComponent()
        fullServer = connection
        ' The connection must contain a backslash, and the text before the first one becomes the
        ' server name, so "Srv\MSDB\Pkg" gives "Srv".
        Dim server As String = fullServer.Substring(0, fullServer.IndexOf("\"))
        txtServerName.Text = server
        Dim fullFile As String = fullServer
        ' Loads the tree first so Find can match node keys. If the path is not found on the server,
        ' nothing is selected.
        btnConnect_Click(Me, Nothing)
        'Find the appropriate Node in the treeView and Highlight it 
        Dim foundNodes As TreeNode() = treeView1.Nodes.Find(fullFile, True)
        If foundNodes.Length > 0 Then
            treeView1.SelectedNode = foundNodes(0)
        End If
    End Sub

    Private Sub SSISServerBrowser_Load(ByVal sender As System.Object, ByVal eventArgs As System.EventArgs)
    End Sub
    Private Sub process(ByVal packageInfos As PackageInfos, ByVal parentNode As TreeNode, ByVal app As Microsoft.SqlServer.Dts.Runtime.Application)
        Try
            Dim tempPackageEnum As PackageInfoEnumerator = packageInfos.GetEnumerator

            While tempPackageEnum.MoveNext
                Dim newPackagePath As PackageInfo = tempPackageEnum.Current
                ' Entries with a version GUID are packages and get image 1; the others are treated
                ' as folders, get image 2 and are expanded by recursion.
                If Not newPackagePath.VersionGUID Is Nothing Then
                    Dim newNode As TreeNode = parentNode.Nodes.Add(parentNode.FullPath + "\" + newPackagePath.Name, newPackagePath.Name, 1, 1)
                Else
                    Dim newNode As TreeNode = parentNode.Nodes.Add(parentNode.FullPath + "\" + newPackagePath.Name, newPackagePath.Name, 2, 2)
                    If parentNode.FullPath + "\" + newPackagePath.Name = packagePath Then
                        treeView1.SelectedNode = newNode
                    End If
                    Dim fullFolderPath As String = newNode.FullPath
                    ' Turns the node path into the server's folder path: for server "Srv",
                    ' "Srv\MSDB\Sales" becomes "/\MSDB\Sales", then "//MSDB/Sales", then
                    ' "/MSDB/Sales".
                    fullFolderPath = "/" + fullFolderPath.Substring(txtServerName.Text.Length)
                    fullFolderPath = fullFolderPath.Replace("\", "/")
                    fullFolderPath = fullFolderPath.Replace("//", "/")
                    Dim tempPackageInfo As PackageInfos = app.GetDtsServerPackageInfos(fullFolderPath, txtServerName.Text)
                    process(tempPackageInfo, newNode, app)
                End If

            End While

        Catch ex As Exception
            ' A failure ends the loop of this call only; nodes already added stay, and an
            ' enclosing call goes on with its remaining entries.
            MessageHandler.ShowMessage("Could not retrieve packages from server. Error was " & ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        End Try
    End Sub

    Private Sub btnConnect_Click(ByVal sender As System.Object, ByVal eventArgs As System.EventArgs)
        Try
            If txtServerName.Text <> "" Then
                Dim newApp As Microsoft.SqlServer.Dts.Runtime.Application = New Microsoft.SqlServer.Dts.Runtime.Application
                Dim tempPackageInfos As PackageInfos = newApp.GetDtsServerPackageInfos("/", txtServerName.Text)
                ' The old tree is cleared only after the root listing succeeds, so a failed
                ' connect leaves it as it was.
                treeView1.Nodes.Clear()
                Dim topLevel As TreeNode = treeView1.Nodes.Add(txtServerName.Text, txtServerName.Text, 0, 0)
                process(tempPackageInfos, topLevel, newApp)
            End If

        Catch ex As Exception
            MessageHandler.ShowMessage("Could not connect to server. Error was " & ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        End Try
    End Sub

    Private Sub okButton_Click(ByVal sender As System.Object, ByVal eventArgs As System.EventArgs)
        fullServer = treeView1.SelectedNode.FullPath
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal eventArgs As System.EventArgs)
        Me.Close()
    End Sub

    Private Sub treeView1_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs)
        ' Image 1 marks packages, so OK can be used only while a package is selected.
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
