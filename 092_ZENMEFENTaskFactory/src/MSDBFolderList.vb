' Shows Integration Services folders, and optionally packages, from SQL Server msdb or the package
' store as a tree, and returns the picked node's backslash path. Before showing the form, the
' caller sets ConnectionInfo, PackageLocation, RootFolder, ShowPackage and optionally
' SelectedPath. The Shown handler calls PopulateMSDBPackagesInfo, which recurses folder by folder,
' tags each node with its path and remembers the node matching SelectedPath in m_SelectedNode.
' That node is selected after loading. Selecting a node copies its tag back into SelectedPath, and
' OK closes with DialogResult.OK.
Imports System.IO
Imports Microsoft.SqlServer.Dts.Runtime

Public Class MSDBFolderList

    Private m_ConnectionInfo As ConnectionInfo
    Private m_SelectedPath As String
    Private m_SelectedNode As TreeNode
    Private m_RootFolder As String = ""
    Private m_ShowPackage As Boolean

    ''' <summary>
    ''' Shared across the recursive population calls so the "&lt;ROOT&gt;" node is added only once;
    ''' nothing here resets it, so a second population with it still True adds no root.
    ''' </summary>
    Private m_RootNodeAdded As Boolean
    Private m_PackageLocation As enumConnectionLocationType
    Private m_RootNode As TreeNode
    ''' <summary>
    ''' Makes the root node expand only on the first folder level that returns items.
    ''' </summary>
    Private m_RootExpanded As Boolean

    Public Property PackageLocation() As enumConnectionLocationType
        Get
            Return m_PackageLocation
        End Get
        Set(value As enumConnectionLocationType)
            ' Only server-based locations are accepted; population treats SSISSTORE as the package
            ' store and any other value as msdb.
            If value = enumConnectionLocationType.FILESYSTEM Then
                Throw New Exception("Invalid Package Location")
            Else
                m_PackageLocation = value
            End If
        End Set
    End Property

    Public Property ShowPackage() As Boolean
        Get
            Return m_ShowPackage
        End Get
        Set(ByVal Value As Boolean)
            m_ShowPackage = Value
        End Set
    End Property
    Public Property RootFolder() As String
        Get
            Return m_RootFolder
        End Get
        Set(ByVal Value As String)
            ' Comparison ignores case and the stored value is upper-cased, so "msdb" is kept as
            ' "MSDB"; the value becomes the starting folder passed to PopulateMSDBPackagesInfo.
            If Value.ToUpper = "MSDB" Or Value.ToUpper = "FILE SYSTEM" Or Value = "" Then
                m_RootFolder = Value.ToUpper
            Else
                Throw New Exception("Invalid root folder")
            End If
        End Set
    End Property
    Public Property SelectedPath() As String
        Get
            Return m_SelectedPath
        End Get
        Set(ByVal Value As String)
            m_SelectedPath = Value
        End Set
    End Property
    Public Property ConnectionInfo() As ConnectionInfo
        Get
            Return m_ConnectionInfo
        End Get
        Set(ByVal Value As ConnectionInfo)
            m_ConnectionInfo = Value
        End Set
    End Property

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        ' With no node selected, clicking OK does nothing.
        If tvMSDBFolderList.SelectedNode IsNot Nothing Then
            ' When packages are shown, only package nodes, which carry the "ssis" image key, close
            ' the dialog; selecting a folder or the root then only shows a message.
            If Not m_ShowPackage OrElse tvMSDBFolderList.SelectedNode.ImageKey = "ssis" Then
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
            Else
                MessageHandler.ShowMessage("Please select a valid package", "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
            End If
        End If
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click

        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub MSDBFolderList_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' Skinning failures are swallowed so the dialog still opens.
            ControlsHelper.InitSkin()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub frmMSDBFolderList_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown

        Try
            Dim ssisApplication As New Application
            lblMsg.Visible = True

            ' Lets the loading label paint before the blocking load, which runs on the UI thread.
            Windows.Forms.Application.DoEvents()

            ' The top-level call starts at RootFolder and fills the tree's own node collection.
            PopulateMSDBPackagesInfo(tvMSDBFolderList.Nodes, _
                            ssisApplication, m_ConnectionInfo.DataSource, _
                            RootFolder, m_ConnectionInfo.UseWindowsAuthentication, _
                            m_ConnectionInfo.UserName, m_ConnectionInfo.Password, m_ConnectionInfo.ConnectionManager)

            lblMsg.Visible = False

            Windows.Forms.Application.DoEvents()

            ' OK becomes usable once any node exists, but when packages are shown the click
            ' handler still rejects non-package nodes.
            cmdOK.Enabled = tvMSDBFolderList.Nodes.Count > 0

            ' Selects the node matched to SelectedPath during loading, or the root when no path
            ' was given.
            If tvMSDBFolderList.Nodes.Count > 0 Then
                If Not m_SelectedNode Is Nothing Then
                    tvMSDBFolderList.SelectedNode = m_SelectedNode
                    tvMSDBFolderList.Select()
                End If
            End If

        Catch ex As Exception
            MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
        End Try

    End Sub

    Public Property RootNodeAdded() As Boolean
        Get
            Return m_RootNodeAdded
        End Get
        Set(value As Boolean)
            m_RootNodeAdded = value
        End Set
    End Property

    ''' <summary>
    ''' Adds nodes for one folder to tvNodes and calls itself for each subfolder, so every folder
    ''' costs one server query; it returns m_SelectedNode, which any earlier call may have set.
    ''' </summary>
    Public Function PopulateMSDBPackagesInfo(ByVal tvNodes As TreeNodeCollection, _
                ByVal ssisApplication As Application, _
                                    ByVal sqlServer As String, _
                                    ByVal sqlFolder As String, _
                                    Optional ByVal bUseWinAuth As Boolean = True, _
                                    Optional ByVal sqlUserName As String = "", _
                                    Optional ByVal sqlPassword As String = "", _
                                    Optional ByVal connectionManager As Object = Nothing) As TreeNode

        ' Check the application object
        If ssisApplication Is Nothing Then
            ssisApplication = New Application
        End If

        ' Shows which folder is being read while the recursion runs.
        If sqlFolder <> "" Then
            lblMsg.Text = "Loading..." & vbCrLf & "[" & sqlFolder & "]"
            Windows.Forms.Application.DoEvents()
        End If


        Dim ssisPackages As PackageInfos
        Dim ssisPackage As PackageInfo
        Dim newNode As TreeNode

        ' Get the packages for the folder

        If PackageLocation = enumConnectionLocationType.SSISSTORE Then
            ' The package store is addressed by machine, so an instance suffix is stripped first.
            ssisPackages = ssisApplication.GetDtsServerPackageInfos(sqlFolder, GetMachineNameFromInstance(sqlServer))
        Else
            ' With Windows authentication the credentials are cleared; in this branch they are
            ' only forwarded to the recursive calls, and GetPackageInfos2 receives the connection
            ' manager.
            If bUseWinAuth Then
                sqlUserName = Nothing
                sqlPassword = Nothing
            End If

            Dim mburl As String = sqlFolder
            Try
                ssisPackages = ssisApplication.GetPackageInfos2(mburl, connectionManager)
            Catch ex As Exception
                ' Maps this one library message to a clearer explanation; every other error is
                ' rethrown unchanged.
                If ex.Message = "No description found" Then
                    Throw New Exception("Could not retrieve packages. The most likely cause of this error is attempting to retrieve packages from a 2008 (or higher) instance of SQL Server from a Integration Services 2005 package.")
                Else
                    Throw
                End If
            End Try

            If PackageLocation = enumConnectionLocationType.SQLSERVER Then
                ' Only the first msdb call adds the root. Its tag is set to "" so that child tags
                ' start with "\", and tvNodes is redirected so the first level of folders hangs
                ' under it.
                If Not m_RootNodeAdded Then
                    m_RootNode = AddFolderNode(tvNodes, "<ROOT>", "closedfolder", "openfolder", True)
                    m_RootNode.Tag = ""
                    tvNodes = m_RootNode.Nodes
                    m_RootNodeAdded = True
                    ' An empty SelectedPath makes the root the preselected node.
                    If String.IsNullOrEmpty(SelectedPath) Then
                        m_SelectedNode = m_RootNode
                    End If
                End If

            End If
        End If


        ' Loop the packages to get the information
        If ssisPackages.Count > 0 Then
            ' Add folder packages
            For Each ssisPackage In ssisPackages
                ' Errors within one folder or its subtree are reported and the loop moves on to
                ' the next sibling.
                Try
                    If ssisPackage.Flags = DTSPackageInfoFlags.Folder Then
                        ' Add folder
                        newNode = New TreeNode(ssisPackage.Name)
                        newNode.ImageKey = "closedfolder"
                        newNode.SelectedImageKey = "openfolder"
                        tvNodes.Add(newNode)
                        ' Tags build the full path. A top-level folder "A" gets "\A", and its
                        ' subfolder "B" gets "\A\B". Under the root, whose tag is "", "A" also
                        ' gets "\A".
                        If newNode.Parent Is Nothing Then
                            newNode.Tag = "\" & ssisPackage.Name
                        Else
                            newNode.Tag = newNode.Parent.Tag.ToString & "\" & ssisPackage.Name
                        End If
                        ' The match ignores case, so a SelectedPath of "\a\b" selects the node
                        ' tagged "\A\B".
                        If Not SelectedPath Is Nothing AndAlso newNode.Tag.ToString.ToUpper = SelectedPath.ToUpper Then
                            newNode.EnsureVisible()
                            newNode.Expand()
                            Me.m_SelectedNode = newNode
                        End If

                        ' Populate the sub nodes

                        PopulateMSDBPackagesInfo(newNode.Nodes, ssisApplication, sqlServer, Path.Combine(ssisPackage.Folder, ssisPackage.Name), bUseWinAuth, sqlUserName, sqlPassword, connectionManager)

                    End If

                Catch ex As Exception
                    MessageHandler.ShowMessage("Could not add folder " & ssisPackage.Name & ". Error was " & ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
                End Try
            Next

            ' Add packages
            For Each ssisPackage In ssisPackages
                ' This second pass places packages after all folders at the same level, and only
                ' when ShowPackage is set.
                If ssisPackage.Flags = DTSPackageInfoFlags.Package AndAlso Me.ShowPackage = True Then
                    ' Add package
                    newNode = New TreeNode(ssisPackage.Name)
                    newNode.ImageKey = "ssis"
                    newNode.SelectedImageKey = "ssis"
                    tvNodes.Add(newNode)
                    If newNode.Parent Is Nothing Then
                        newNode.Tag = "\" & ssisPackage.Name
                    Else
                        newNode.Tag = newNode.Parent.Tag.ToString & "\" & ssisPackage.Name
                    End If
                    If Not SelectedPath Is Nothing AndAlso newNode.Tag.ToString.ToUpper = SelectedPath.ToUpper Then
                        newNode.EnsureVisible()
                        newNode.Expand()
                        Me.m_SelectedNode = newNode
                    End If
                End If
            Next
            ' Runs at every level that returned items, so the remembered node ends up expanded.
            If m_SelectedNode IsNot Nothing Then m_SelectedNode.Expand()
            If Me.m_RootNode IsNot Nothing AndAlso Not m_RootExpanded Then
                m_RootNode.Expand()
                m_RootExpanded = True
            End If
            Console.WriteLine()
        End If
        ' The return value is the same for every level, and is Nothing if no node matched and no
        ' root was added.
        Return Me.m_SelectedNode
    End Function

    ''' <summary>
    ''' Turns "SRV01\INST1" into "SRV01". IndexOf &gt; 0 leaves a string starting with "\" uncut.
    ''' Local aliases such as "." or "(local)" become this computer's name, because they are matched
    ''' with StartsWith on the trimmed, upper-cased text.
    ''' </summary>
    Public Function GetMachineNameFromInstance(ByVal sMachine As String) As String
        ' Extract the computer name from the instance name
        If sMachine.IndexOf("\") > 0 Then
            sMachine = sMachine.Substring(0, sMachine.IndexOf("\"))
        End If
        Dim sUpperMachine As String = sMachine.Trim().ToUpper
        If sUpperMachine.StartsWith("LOCALHOST") Or sUpperMachine.StartsWith(".") Or sUpperMachine.StartsWith("(LOCAL)") Or sUpperMachine.StartsWith("(LOCALHOST)") Or sUpperMachine.StartsWith("127.0.0.1") Then
            sMachine = My.Computer.Name
        End If
        Return sMachine
    End Function
    Private Function AddFolderNode(ByVal tvNodes As TreeNodeCollection, ByVal sName As String, _
                                            Optional ByVal sImageKey As String = "closedfolder", _
                                            Optional ByVal sSelectedImageKey As String = "openfolder", _
                                            Optional ByVal bInsureVisible As Boolean = False) As TreeNode

        Dim newNode As TreeNode
        newNode = New TreeNode(sName)
        newNode.ImageKey = sImageKey
        newNode.SelectedImageKey = sSelectedImageKey
        tvNodes.Add(newNode)
        ' The tag is always "\" plus the name, whatever the parent, so it is only correct for
        ' top-level nodes; the caller overwrites the root's tag afterwards.
        newNode.Tag = "\" & sName
        ' Used for the root so it is shown and opened as soon as it is added.
        If bInsureVisible Then
            newNode.EnsureVisible()
            newNode.Expand()
        End If

        If Not SelectedPath Is Nothing AndAlso newNode.Tag.ToString.ToUpper = SelectedPath.ToUpper Then
            newNode.EnsureVisible()
            newNode.Expand()
            Me.m_SelectedNode = newNode
        End If
        Return newNode
    End Function

    ''' <summary>
    ''' Copies the node's path into SelectedPath, where selecting the root yields "", and enables OK
    ''' even for folders; OK_Button_Click still filters.
    ''' </summary>
    Private Sub tvMSDBFolderList_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvMSDBFolderList.AfterSelect
        If e.Node.Tag IsNot Nothing Then
            m_SelectedPath = e.Node.Tag.ToString
            cmdOK.Enabled = True
        End If
    End Sub
End Class
