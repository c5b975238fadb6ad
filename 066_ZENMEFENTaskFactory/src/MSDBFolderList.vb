' A Windows Forms dialog that lets the user browse SSIS packages in MSDB, the SSIS package store
' or an SSIS catalog, and choose a path. The caller sets ConnectionInfo and PackageLocation (and
' optionally RootFolder, ShowPackage and SelectedPath) before showing it. On Shown the form builds
' the tree through PopulateMSDBPackagesInfo, which recurses once per folder and stores each node's
' backslash-joined path in its Tag. AfterSelect copies the selected node's Tag into SelectedPath,
' and OK closes with DialogResult.OK only when packages are hidden or a package node is chosen.
' The fields selNode, cRootNode and bRootExpanded persist across the recursive calls, so one tree
' build shares them.
Imports Microsoft.SqlServer.Dts.Runtime
Imports System.IO
Public Class MSDBFolderList
    Private connInfo As ConnectionInfo
    Private cSelPath As String
    ''' <summary>
    ''' Node whose Tag matched SelectedPath during population; set by AddNode or either population
    ''' pass, and selected in Shown.
    ''' </summary>
    Private selNode As TreeNode
    Private cRootFolder As String = ""
    Private dfltPackageShow As Boolean
    ''' <summary>
    ''' Stays True after the first "&lt;ROOT&gt;" node is added, so recursive calls for subfolders
    ''' do not add another root.
    ''' </summary>
    Private bRootNodeAdded As Boolean
    Private cLocation As enumConnectionLocationType
    ''' <summary>
    ''' The "&lt;ROOT&gt;" node for SQLSERVER locations, expanded once at the end of the first level
    ''' that finishes listing items.
    ''' </summary>
    Private cRootNode As TreeNode
    Private bRootExpanded As Boolean
    ''' <summary>
    ''' FILESYSTEM is rejected with an exception; every other location type is stored as given.
    ''' </summary>
    Property PackageLocation() As enumConnectionLocationType
        Get
            Return cLocation
        End Get
        Set(ByVal value As enumConnectionLocationType)
            ''if it is a file then don't show this form
            If value = enumConnectionLocationType.FILESYSTEM Then
                Throw New Exception("Invalid Package Location")
            Else
                cLocation = value
            End If
        End Set
    End Property
    'property for default SSIS Package show value
    Property ShowPackage() As Boolean
        Get
            Return dfltPackageShow
        End Get
        Set(ByVal dfltvalue As Boolean)
            dfltPackageShow = dfltvalue
        End Set
    End Property
    'property for default selected sub-folder
    Property RootFolder() As String
        Get
            Return cRootFolder
        End Get
        Set(ByVal value As String)
            ' Accepts "MSDB" or "FILE SYSTEM" in any letter case, or an empty string, and stores
            ' it upper-cased, so "msdb" becomes "MSDB"; anything else throws.
            If value.ToUpper = "MSDB" Or value.ToUpper = "FILE SYSTEM" Or value = "" Then
                cRootFolder = value.ToUpper
            Else
                Throw New Exception("Invalid root folder")
            End If
        End Set
    End Property
    'property to contain the SELECTED PATH from the tree view
    Property SelectedPath() As String
        Get
            Return cSelPath
        End Get
        Set(ByVal dfltValue As String)
            cSelPath = dfltValue
        End Set
    End Property
    'property for connection information
    Property ConnectionInfo() As ConnectionInfo
        Get
            Return connInfo
        End Get
        Set(ByVal value As ConnectionInfo)
            connInfo = value
        End Set
    End Property
    'event to handle when the ok is clicked
    'if the node is not a package then dont let the form close at all.
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        If (Not Me.tvMSDBFolderList.SelectedNode Is Nothing) Then
            ' When packages are shown, only package nodes carry the "ssis" key. Folder, root,
            ' catalog and project nodes then keep the dialog open even though AfterSelect may
            ' already have changed SelectedPath.
            If Not Me.ShowPackage OrElse tvMSDBFolderList.SelectedNode.ImageKey = "ssis" Then
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
            Else
                MessageHandler.ShowMessage("Please select a valid package", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            End If
        End If
    End Sub
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub MSDBFolderList_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Skin initialisation errors are swallowed so the dialog still loads.
            ControlsHelper.InitSkin()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub MSDBFolderList_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        Try
            Dim app As Microsoft.SqlServer.Dts.Runtime.Application = New Microsoft.SqlServer.Dts.Runtime.Application
            Me.lblMsg.Visible = True
            ' DoEvents lets the "loading" label paint before the tree load blocks the UI thread.
            Windows.Forms.Application.DoEvents()


            ' Assumes ConnectionInfo was set beforehand; if it is Nothing, the exception is caught
            ' below and its message is shown.
            Dim rootNode As TreeNode = PopulateMSDBPackagesInfo(tvMSDBFolderList.Nodes, app, connInfo.DataSource, RootFolder, connInfo.UseWindowsAuthentication, connInfo.UserName, connInfo.Password, connInfo.ConnectionManager)

            Me.lblMsg.Visible = False
            Windows.Forms.Application.DoEvents()

            ' With an empty tree there is nothing to pick, so OK stays disabled until AfterSelect
            ' enables it.
            Me.cmdOK.Enabled = tvMSDBFolderList.Nodes.Count > 0

            ' Selecting selNode raises AfterSelect, which copies its Tag into SelectedPath and
            ' enables OK.
            If tvMSDBFolderList.Nodes.Count > 0 AndAlso Me.selNode IsNot Nothing Then
                Me.tvMSDBFolderList.SelectedNode = selNode
                Me.tvMSDBFolderList.Select()

            End If
        Catch ex As Exception
            MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        End Try

    End Sub

    Property RootNodeAdded() As Boolean
        Get
            Return bRootNodeAdded
        End Get
        Set(ByVal value As Boolean)
            bRootNodeAdded = value
        End Set
    End Property

    Public Function PopulateCatalogPackages(ByVal sqlServer As String) As TreeNode
        Try
            Dim integrationServices As Microsoft.SqlServer.Management.IntegrationServices.IntegrationServices = Nothing
            ' An open SqlConnection on ConnectionInfo is reused; any other connection type, or
            ' none, falls through to an SMO Server built from the server name.
            If Not ConnectionInfo.DBConnection Is Nothing Then
                Select Case True
                    Case TypeOf ConnectionInfo.DBConnection Is SqlClient.SqlConnection
                        integrationServices = New Microsoft.SqlServer.Management.IntegrationServices.IntegrationServices(CType(ConnectionInfo.DBConnection, SqlClient.SqlConnection))
                End Select

            End If

            If integrationServices Is Nothing Then
                Dim sSvr As New Microsoft.SqlServer.Management.Smo.Server(sqlServer)
                integrationServices = New Microsoft.SqlServer.Management.IntegrationServices.IntegrationServices(sSvr)
            End If

            If integrationServices.Catalogs.Count = 0 Then
                MessageHandler.ShowMessage("An Integration Services catalog (SSISDB) was not found on this server instance " & integrationServices.Name & "." & vbCrLf & "To deploy a project to this server, you must create the SSISDB catalog." & vbCrLf & "Open the Create Catalog dialog box from the Integration Services Catalogs node.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                Return Nothing
            End If

            Dim t As Microsoft.SqlServer.Management.IntegrationServices.Catalog = Nothing
            ' The empty loop leaves t holding the last catalog in the collection, and only that
            ' catalog is shown.
            For Each t In integrationServices.Catalogs
            Next

            ' AddNode gives the catalog node the Tag "\Catalog: <name>"; the folder and project
            ' nodes below get no Tag, so selecting them leaves SelectedPath unchanged.
            Dim n As TreeNode = AddNode(tvMSDBFolderList.Nodes, "Catalog: " & t.Name, "closedfolder", "openfolder", False)

            For Each f As Microsoft.SqlServer.Management.IntegrationServices.CatalogFolder In t.Folders
                Dim nf As TreeNode = New TreeNode("Folder: " & f.Name)
                n.Nodes.Add(nf)

                For Each p As Microsoft.SqlServer.Management.IntegrationServices.ProjectInfo In f.Projects
                    Dim nProj As TreeNode = New TreeNode("Project: " & p.Name)
                    nf.Nodes.Add(nProj)

                    For Each pkg As Microsoft.SqlServer.Management.IntegrationServices.PackageInfo In p.Packages
                        Dim nPkg As TreeNode = New TreeNode("Package: " & pkg.Name)
                        ' Package paths take the form "\SSISDB\<folder>\<project>\<package>", e.g.
                        ' "\SSISDB\Sales\Load\Daily.dtsx".
                        nPkg.Tag = String.Format("\SSISDB\{0}\{1}\{2}", f.Name, p.Name, pkg.Name)
                        nPkg.ImageKey = "ssis"
                        nPkg.SelectedImageKey = "ssis"
                        nProj.Nodes.Add(nPkg)

                    Next
                Next

            Next

            Return n
        Catch ex As Exception
            MessageHandler.ShowMessage("Could not retrieve packages from SSIS Catalog. Error was " & ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            Return Nothing
        End Try
    End Function

    Public Function PopulateMSDBPackagesInfo(ByVal tvNodes As TreeNodeCollection, ByVal ssisApplication As Microsoft.SqlServer.Dts.Runtime.Application, ByVal sqlServer As String, ByVal sqlFolder As String, Optional ByVal bUseWinAuth As Boolean = True, Optional ByVal sqlUserName As String = "", Optional ByVal sqlPassword As String = "", Optional ByVal connectionManager As Object = Nothing) As TreeNode
        ' For catalogs the tree is built by PopulateCatalogPackages and Nothing is returned; Shown
        ' still selects selNode if AddNode matched SelectedPath to the catalog node.
        If Me.PackageLocation = enumConnectionLocationType.Catalog Then
            Dim rootNode As TreeNode = PopulateCatalogPackages(sqlServer)
            Return Nothing
        End If



        Dim objICollection As PackageInfos
        Dim t As PackageInfo
        If ssisApplication Is Nothing Then
            ssisApplication = New Microsoft.SqlServer.Dts.Runtime.Application
        End If

        ' Nested calls pass a non-empty folder, so the label shows each folder as it is loaded.
        If sqlFolder <> "" Then 'Root Node
            lblMsg.Text = "Loading..." & vbCrLf & "[" & sqlFolder & "]"
            Windows.Forms.Application.DoEvents()

        End If

        If PackageLocation = enumConnectionLocationType.SSISSTORE Then
            ' The package store is addressed by machine name, so any instance suffix is removed
            ' first.
            objICollection = ssisApplication.GetDtsServerPackageInfos(sqlFolder, GetMachineNameFromInstance(sqlServer))
        Else
            ' Under Windows authentication the credentials are cleared before being passed down to
            ' the recursive calls; the listing itself uses only connectionManager.
            If bUseWinAuth Then
                sqlUserName = Nothing
                sqlPassword = Nothing
            End If
            Dim ws As String = sqlFolder
            Try
                objICollection = ssisApplication.GetPackageInfos2(ws, connectionManager)
            Catch ex As Exception
                ' Only this exact message is replaced with a more specific explanation; every
                ' other error is rethrown unchanged.
                If ex.Message = "No description found" Then
                    Throw New Exception("Could not retrieve packages. The most likely cause of this error is attempting to retrieve packages from a 2008 (or higher) instance of SQL Server from a Integration Services 2005 package.")
                Else
                    Throw
                End If
            End Try
            ' On the first SQLSERVER call a "<ROOT>" node with an empty Tag is added and tvNodes
            ' is redirected to it, so top-level items nest under it and their Tags still start
            ' with "\" (child "Sales" gets "\Sales").
            If Me.PackageLocation = enumConnectionLocationType.SQLSERVER Then
                If Not Me.RootNodeAdded Then
                    cRootNode = AddNode(tvNodes, "<ROOT>", "closedfolder", "openfolder", True)
                    cRootNode.Tag = ""
                    tvNodes = cRootNode.Nodes
                    Me.RootNodeAdded = True

                    ' With no preset path the root node becomes the default selection.
                    If String.IsNullOrEmpty(Me.SelectedPath) Then
                        selNode = cRootNode
                    End If

                End If
            End If


        End If


        Dim tn As TreeNode


        ' Two passes over the same collection add all folders before any package, so at each level
        ' folders list above packages.
        If objICollection.Count > 0 Then
            Dim enumPackages As PackageInfoEnumerator = objICollection.GetEnumerator()
            While enumPackages.MoveNext()
                t = enumPackages.Current
                Try
                    If t.Flags = DTSPackageInfoFlags.Folder Then
                        tn = New TreeNode(t.Name)
                        tn.ImageKey = "closedfolder"
                        tn.SelectedImageKey = "openfolder"
                        Dim nRootNode As Integer = tvNodes.Add(tn)
                        'set the tag property of the tree view with the selected path
                        If tn.Parent Is Nothing Then
                            tn.Tag = "\" & t.Name
                        Else
                            tn.Tag = tn.Parent.Tag.ToString & "\" & t.Name
                        End If

                        'if the selected path is valid then set the selected path to nodes
                        If Not SelectedPath Is Nothing Then
                            ' Paths are compared case-insensitively by upper-casing both sides.
                            If tn.Tag.ToString.ToUpper = SelectedPath.ToUpper Then
                                tn.EnsureVisible()
                                tn.Expand()
                                selNode = tn

                            End If
                        End If
                        ' Recurses into the folder, adding its children under tn; the combined
                        ' folder and name become the sqlFolder for the next level, and the shared
                        ' fields carry the selection and root state across calls.
                        Me.PopulateMSDBPackagesInfo(tn.Nodes, ssisApplication, sqlServer, IO.Path.Combine(t.Folder, t.Name), bUseWinAuth, sqlUserName, sqlPassword, connectionManager)

                    End If

                Catch ex As Exception
                    ' A failing folder is reported and skipped, and the loop continues with the
                    ' next item.
                    MessageHandler.ShowMessage("Could not add folder " & t.Name & ". Error was " & ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                End Try
            End While


            Dim enumAllPackages As PackageInfoEnumerator = objICollection.GetEnumerator()
            While enumAllPackages.MoveNext()
                t = enumAllPackages.Current

                ' Items flagged as folders were handled in the first pass; only package items are
                ' added here.
                If t.Flags = DTSPackageInfoFlags.Package Then
                    ' When ShowPackage is False no "ssis" node is added here, and OK accepts the
                    ' selected folder.
                    If Me.ShowPackage Then

                        tn = New TreeNode(t.Name)
                        tn.ImageKey = "ssis"
                        tn.SelectedImageKey = "ssis"
                        tvNodes.Add(tn)
                        'set the tag property of the tree view with the selected path
                        If tn.Parent Is Nothing Then
                            tn.Tag = "\" & t.Name
                        Else
                            tn.Tag = tn.Parent.Tag.ToString & "\" & t.Name
                        End If

                        'if the selected path is valid then set the selected path to nodes
                        If Not SelectedPath Is Nothing Then
                            If tn.Tag.ToString.ToUpper = SelectedPath.ToUpper Then
                                tn.EnsureVisible()
                                tn.Expand()
                                selNode = tn

                            End If
                        End If
                    End If
                End If
            End While

            ' Expanded again at each level, because selNode may have been set deeper in the
            ' recursion or in an earlier pass.
            If Not Me.selNode Is Nothing Then Me.selNode.Expand()

            ' bRootExpanded makes the root expand only once, however many recursive calls reach
            ' this point.
            If Me.cRootNode IsNot Nothing AndAlso Not Me.bRootExpanded Then
                Me.cRootNode.Expand()
                Me.bRootExpanded = True
            End If

            Console.WriteLine()
        End If
        ' Returns the shared selNode, which may have been found in this call or an earlier one, or
        ' Nothing when no Tag matched.
        Return selNode

    End Function

    ''' <summary>
    ''' Strips any instance name and maps local aliases to this computer's name, e.g. "SRV01\SQL2"
    ''' gives "SRV01" and ".\SQL2" gives "." and then My.Computer.Name.
    ''' </summary>
    Public Function GetMachineNameFromInstance(ByVal sMachine As String) As String
        ' IndexOf must be greater than zero, so a string that begins with a backslash keeps its
        ' whole text.
        If sMachine.IndexOf("\") > 0 Then
            sMachine = sMachine.Substring(0, sMachine.IndexOf("\"))
        End If
        'if it is local host then instead of giving an i.p address
        'get and return the machine name
        Dim sCheckString As String = sMachine.Trim.ToUpper

        If sCheckString.StartsWith("LOCALHOST") Or sCheckString.StartsWith(".") Or sCheckString.StartsWith("(LOCAL)") Or sCheckString.StartsWith("(LOCALHOST)") Or sCheckString.StartsWith("127.0.0.1") Then
            sMachine = My.Computer.Name
        End If
        Return sMachine

    End Function

    ''' <summary>
    ''' Adds a node whose Tag is "\" plus its text, whatever its parent, and makes it selNode when
    ''' that Tag matches SelectedPath.
    ''' </summary>
    Private Function AddNode(ByVal nodes As TreeNodeCollection, ByVal text As String, Optional ByVal imageKey As String = "closedfolder", Optional ByVal selectedImageKey As String = "openfolder", Optional ByVal expandNode As Boolean = False) As TreeNode
        Dim node As New TreeNode(text)
        node.ImageKey = imageKey
        node.SelectedImageKey = selectedImageKey
        nodes.Add(node)
        node.Tag = "\" & text
        If expandNode Then
            node.EnsureVisible()
            node.Expand()
        End If


        If Not SelectedPath Is Nothing Then
            If node.Tag.ToString.ToUpper = SelectedPath.ToUpper Then
                node.EnsureVisible()
                node.Expand()
                selNode = node
            End If
        End If
        Return node
    End Function
    ''' <summary>
    ''' Nodes without a Tag, such as catalog folder and project nodes, leave SelectedPath and the OK
    ''' button unchanged.
    ''' </summary>
    Private Sub tvMSDBFolderList_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvMSDBFolderList.AfterSelect
        If Not e.Node.Tag Is Nothing Then
            Me.cSelPath = e.Node.Tag.ToString()
            Me.cmdOK.Enabled = True

        End If
    End Sub

End Class
