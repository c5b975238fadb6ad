' Shows pipeline columns, package variables and connection managers as a tree under three
' top-level folders, describes the selected node in a label, and re-raises double-click and drag
' events for the host. LoadUI clears the tree and rebuilds it, and each loader adds its own
' folder. RefreshTreeForUsedCols later updates the Columns folder in place, matching nodes by
' qualified name instead of rebuilding it. The Columns folder is found again by its text, so the
' folder constants also act as lookup keys. The three fields keep the last inputs given to LoadUI.
Imports ZENMEFEN.TaskFactory.ControlsHelper
Public Class ColumnBrowser
#Region "Member variables"
    ''' <summary>
    ''' Object to hold the list of columns 
    ''' </summary>
    ''' <remarks></remarks>
    Private mvColumns As List(Of ExpressionEngine.ExpressionFieldInfo)


    ''' <summary>
    ''' Object to hold the list of variables
    ''' </summary>
    ''' <remarks></remarks>
    Private mvVariables As Microsoft.SqlServer.Dts.Runtime.Variables

    ''' <summary>
    ''' Object to hold the list of connection managers
    ''' </summary>
    ''' <remarks></remarks>
    Private mvConnectionManagers As Microsoft.SqlServer.Dts.Runtime.Connections


    ''' <summary>
    ''' Event to capture the double click on node
    ''' </summary>
    ''' <remarks></remarks>
    Public Event DoubleClickNode(ByVal sender As Object, ByVal e As NodeClickArgs)

#End Region

#Region "const"
    ''' <summary>
    ''' Constant column folder string
    ''' </summary>
    ''' <remarks></remarks>
    Private Const COLUMN_FOLDER As String = "Columns"

    ''' <summary>
    ''' Constant variable folder string
    ''' </summary>
    ''' <remarks></remarks>
    Private Const VARIABLE_FOLDER As String = "Variables"

    ''' <summary>
    ''' Constant Connection folder string
    ''' </summary>
    ''' <remarks></remarks>
    Private Const BOXES_FOLDER As String = "Connections"
#End Region

#Region "Constructor"

    ''' <summary>
    ''' Constructor. Initializes the UI
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Try
            ControlsHelper.SetupTreeView(Me.tvColumnsAndVars, ControlsHelper.SmallImageList, True, True)
        Catch ex As Exception
            '''''''swallow it
        End Try

    End Sub

#End Region

#Region "Load/Refresh"
    ''' <summary>
    ''' Folder order follows the call order: Variables, then Connections, then Columns. The
    ''' Variables and Connections folders are added even when their input is Nothing, but the
    ''' Columns folder is skipped when inColumns is Nothing; RefreshTreeForUsedCols creates it later
    ''' in that case.
    ''' </summary>
    Public Sub LoadUI(ByVal inColumns As List(Of ExpressionEngine.ExpressionFieldInfo), ByVal inVars As Microsoft.SqlServer.Dts.Runtime.Variables, ByVal inConns As Microsoft.SqlServer.Dts.Runtime.Connections)
        mvColumns = inColumns
        mvVariables = inVars
        mvConnectionManagers = inConns
        Me.tvColumnsAndVars.Nodes.Clear()

        LoadVariables(mvVariables)
        LoadConnections(mvConnectionManagers)
        If Not mvColumns Is Nothing Then
            LoadColumns(mvColumns)
        End If
    End Sub

    ''' <summary>
    ''' The key is built from two flags: an unused normal column gives "column", a used normal
    ''' column gives "column_used", and a used variable column gives "column_v_used".
    ''' </summary>
    Private Shared Function GetIconKeyForCol(ByVal vCol As ExpressionEngine.ExpressionFieldInfo) As String
        Dim vImageKey As String = "column"
        If vCol.IsVariableColumn Then vImageKey = "column_v"
        If vCol.IsUsed Then vImageKey &= "_used"
        Return vImageKey
    End Function

    ''' <summary>
    ''' Works in two passes: the first counts each lowercased name and keeps the first column seen
    ''' for it, and the second picks the display text. If two sources both supply Amount, its count
    ''' is 2 and both nodes show their qualified names; a unique name with non-alphanumeric
    ''' characters, such as Order Date, shows as [Order Date]; any other unique name shows
    ''' unchanged.
    ''' </summary>
    Public Sub LoadColumns(ByVal inCols As List(Of ExpressionEngine.ExpressionFieldInfo))
        Dim vAllNumberedColumns As Dictionary(Of String, Integer)
        Dim vAllColumns As Dictionary(Of String, ExpressionEngine.ExpressionFieldInfo)

        ' The folder is created even when inCols is Nothing, which leaves an empty Columns folder.
        Dim vColumnsNode As TreeNode = AddTreeNode(Me.tvColumnsAndVars.Nodes, COLUMN_FOLDER, Nothing, "closedfolder", "openfolder", "")

        If Not inCols Is Nothing Then
            Dim vColName1 As String

            vAllNumberedColumns = New Dictionary(Of String, Integer)
            vAllColumns = New Dictionary(Of String, ExpressionEngine.ExpressionFieldInfo)
            For Each vColumn As ExpressionEngine.ExpressionFieldInfo In inCols
                ' Lowercasing makes the duplicate check case-insensitive, so ID and id count as
                ' the same name.
                vColName1 = vColumn.Name.ToLower
                If vAllNumberedColumns.ContainsKey(vColName1) Then
                    vAllNumberedColumns(vColName1) = vAllNumberedColumns(vColName1) + 1

                Else
                    vAllColumns.Add(vColName1, vColumn)
                    vAllNumberedColumns.Add(vColName1, 1)
                End If
            Next

            For Each vColumn As ExpressionEngine.ExpressionFieldInfo In inCols
                vColName1 = vColumn.Name.ToLower

                Dim vDispColName As String = vColumn.Name
                Dim vTagColName As String = vColumn.QualifiedName

                ' The first pass added every lowered name, so ContainsKey always holds here and
                ' the branch depends only on the count.
                If vAllNumberedColumns.ContainsKey(vColName1) AndAlso vAllNumberedColumns(vColName1) > 1 Then
                    vDispColName = vTagColName
                Else
                    If vAllColumns(vColName1).HasNonAlphaNumericInName Then
                        vDispColName = "[" & vAllColumns(vColName1).Name & "]"
                    End If
                End If
                Dim vImageKey As String = GetIconKeyForCol(vColumn)

                ' The qualified name goes in as the last argument, matching the key that
                ' RefreshTreeColumnsAndSize uses to find nodes; if one node fails to add, it is
                ' skipped and the remaining columns still load.
                Try
                    AddTreeNode(vColumnsNode.Nodes, vDispColName, vColumn, vImageKey, vImageKey, vTagColName)
                Catch ex As Exception
                    '''''''swallow it
                End Try
            Next
            vColumnsNode.Expand()
        End If
    End Sub


#End Region

#Region "Double Click"
    ''' <summary>
    ''' Event on double click of a node
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub tvColumnsAndVars_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tvColumnsAndVars.DoubleClick
        Try
            ' Folder nodes have no parent, so only item nodes inside a folder raise
            ' DoubleClickNode; the sender passed on is the tree view itself.
            If Not Me.tvColumnsAndVars.SelectedNode Is Nothing AndAlso Not Me.tvColumnsAndVars.SelectedNode.Parent Is Nothing Then

                RaiseEvent DoubleClickNode(sender, New NodeClickArgs(Me.tvColumnsAndVars.SelectedNode))
            End If
        Catch ex As Exception
            '''''swallow it
        End Try
    End Sub

    Public Sub RefreshTreeForUsedCols(ByVal inputFields As List(Of ExpressionEngine.ExpressionFieldInfo))
        ' If LoadUI skipped the Columns folder, it is created here once fields arrive; when both
        ' the folder and inputFields are missing, nothing happens because the refresh ignores a
        ' Nothing list.
        Dim vColumnsNode As TreeNode = GetColumnRootNode()
        If vColumnsNode Is Nothing AndAlso Not inputFields Is Nothing Then
            vColumnsNode = AddTreeNode(Me.tvColumnsAndVars.Nodes, COLUMN_FOLDER, Nothing, "closedfolder", "openfolder", "")
        End If
        RefreshTreeColumnsAndSize(inputFields, vColumnsNode)
    End Sub

    ''' <summary>
    ''' Reconciles the existing column nodes with inCols by qualified name. Nodes whose column is
    ''' gone are removed, matching nodes get the new column object and a recomputed icon, and
    ''' columns without a node are added. Unlike LoadColumns, added nodes show the plain Name, and
    ''' existing nodes keep their text.
    ''' </summary>
    Private Sub RefreshTreeColumnsAndSize(ByVal inCols As List(Of ExpressionEngine.ExpressionFieldInfo), _
                     ByVal columnItm As TreeNode)
        If Not inCols Is Nothing Then
            Dim vAllColumns As New Dictionary(Of String, ExpressionEngine.ExpressionFieldInfo)
            For Each vColumn As ExpressionEngine.ExpressionFieldInfo In inCols
                Try
                    ' A repeated qualified name makes Add throw; the empty Catch keeps the first
                    ' column with that name.
                    vAllColumns.Add(vColumn.QualifiedName, vColumn)
                Catch ex As Exception
                End Try
            Next

            ' Removal waits until after the loops, because removing from Nodes while For Each
            ' enumerates it would throw.
            Dim vDeletedNodes As New List(Of TreeNode)

            Dim vRootNode As TreeNode = GetColumnRootNode()
            For Each vNode As TreeNode In vRootNode.Nodes
                Try
                    ' A node whose Tag is Nothing or is not a column throws here and is skipped,
                    ' so it is neither retagged nor removed.
                    Dim vColumn As ExpressionEngine.ExpressionFieldInfo = CType(vNode.Tag, ExpressionEngine.ExpressionFieldInfo)
                    If vAllColumns.ContainsKey(vColumn.QualifiedName) = False Then
                        vDeletedNodes.Add(vNode)
                    Else
                        ' Retagging means AfterSelect shows the current column object's details.
                        vNode.Tag = vAllColumns(vColumn.QualifiedName)
                    End If


                Catch
                End Try

            Next

            For Each vColumn As ExpressionEngine.ExpressionFieldInfo In inCols
                Try
                    Dim vNodeFound As Boolean = False
                    If columnItm.Nodes.ContainsKey(vColumn.QualifiedName) Then
                        Dim vNode As TreeNode = columnItm.Nodes(vColumn.QualifiedName)
                        ' The icon is recomputed, so a column whose IsUsed flag has changed
                        ' switches between the plain and _used image.
                        vNode.ImageKey = GetIconKeyForCol(vColumn)
                        vNode.SelectedImageKey = vNode.ImageKey
                        vNodeFound = True
                    End If

                    If vNodeFound = False Then
                        Dim vImageKey As String = GetIconKeyForCol(vColumn)
                        AddTreeNode(columnItm.Nodes, vColumn.Name, vColumn, vImageKey, vImageKey, vColumn.QualifiedName)
                    End If
                Catch
                End Try

            Next

            Try
                For Each vNode As TreeNode In vDeletedNodes
                    columnItm.Nodes.Remove(vNode)
                Next

            Catch ex As Exception

            End Try
        End If
    End Sub


    ''' <summary>
    ''' Returns the first top-level node whose text is exactly "Columns", or Nothing if it has not
    ''' been created.
    ''' </summary>
    Public Function GetColumnRootNode() As TreeNode
        For Each vNode As TreeNode In Me.tvColumnsAndVars.Nodes
            If vNode.Text = COLUMN_FOLDER Then
                Return vNode
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Gets the description of the columns
    ''' </summary>
    ''' <param name="vCol"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetColDesc(ByVal vCol As ExpressionEngine.ExpressionFieldInfo) As String
        ' Placeholder {6} is the lineage ID and appears before {1}, the source, so argument order
        ' differs from display order; for Amount with lineage 12, the first line begins
        ' "<b>Column:</b> Amount (ID=12".
        Return String.Format("" _
                & "<b>Column:</b> {0} (ID={6}, Src={1})" & ControlChars.CrLf _
                & "<b>Datatype:</b> {2}" & ControlChars.CrLf _
                & "<b>Length:</b> {3}, <b>Precision/Scale:</b> ({4},{5})", _
                vCol.Name, _
                vCol.SourceComponent, _
                vCol.DatatypeStr, _
                vCol.Length, _
                vCol.Precision, _
                vCol.Scale, _
                vCol.LineageID)
    End Function

    ''' <summary>
    ''' Adds one group of variables under vRootNode: user variables when addSystemVariables is
    ''' False, system variables when it is True. Object-typed variables and those whose Value cannot
    ''' become a string are left out. A user variable User::Count of type Int32 becomes node text
    ''' @[User::Count] with Tag "User::Count [Int32]", which AfterSelect shows.
    ''' </summary>
    Private Sub LoadVariables(ByVal varList As Microsoft.SqlServer.Dts.Runtime.Variables, ByVal vRootNode As TreeNode, ByVal addSystemVariables As Boolean)
        Dim vPath As String

        Dim vVarEnumerator As Microsoft.SqlServer.Dts.Runtime.VariableEnumerator = varList.GetEnumerator

        While vVarEnumerator.MoveNext()
            Dim vVariable As Microsoft.SqlServer.Dts.Runtime.Variable = vVarEnumerator.Current
            If vVariable.DataType <> TypeCode.Object Then

                ' Together with the next check, this keeps exactly one group per call.
                If Not addSystemVariables AndAlso vVariable.SystemVariable = True Then
                    Continue While
                End If

                If addSystemVariables AndAlso vVariable.SystemVariable = False Then
                    Continue While
                End If

                ' The ToString call only probes the value: a Value of Nothing, or one that throws
                ' on access, keeps the variable out of the tree.
                Try
                    Dim vvalue As String = vVariable.Value.ToString
                Catch ex As Exception
                    Continue While
                End Try

                If vVariable.SystemVariable Then
                    vPath = "sysvariable"
                Else
                    vPath = "variable"
                End If
                AddTreeNode(vRootNode.Nodes, "@[" & vVariable.QualifiedName & "]", String.Format("{0} [{1}]", vVariable.QualifiedName, vVariable.DataType.ToString), vPath, vPath, "")
            End If
        End While
    End Sub

    ''' <summary>
    ''' Each connection manager becomes a node with text @@[Name] and a Tag string made of its name
    ''' and creation name. The folder is added even when connList is Nothing.
    ''' </summary>
    Public Sub LoadConnections(ByVal connList As Microsoft.SqlServer.Dts.Runtime.Connections)

        Dim vRootNode As TreeNode = AddTreeNode(Me.tvColumnsAndVars.Nodes, BOXES_FOLDER, Nothing, "closedfolder", "openfolder", "")

        If Not connList Is Nothing Then
            Dim vConnEnumerator As Microsoft.SqlServer.Dts.Runtime.ConnectionEnumerator = connList.GetEnumerator

            Dim vPath As String
            While vConnEnumerator.MoveNext()
                Dim vBox As Microsoft.SqlServer.Dts.Runtime.ConnectionManager = vConnEnumerator.Current

                vPath = "connection"
                Dim vCollNode As TreeNode = AddTreeNode(vRootNode.Nodes, "@@[" & vBox.Name & "]", String.Format("{0} [{1}]", vBox.Name, vBox.CreationName), vPath, vPath, "")

            End While
        End If

    End Sub


    ''' <summary>
    ''' Both passes share one folder, so user variables are listed above system variables.
    ''' </summary>
    Public Sub LoadVariables(ByVal varList As Microsoft.SqlServer.Dts.Runtime.Variables)
        Dim vRootNode As TreeNode = AddTreeNode(Me.tvColumnsAndVars.Nodes, VARIABLE_FOLDER, Nothing, "closedfolder", "openfolder", "")

        If Not varList Is Nothing Then
            LoadVariables(varList, vRootNode, False)
            LoadVariables(varList, vRootNode, True)
        End If

    End Sub


    ''' <summary>
    ''' Event to describe the columns on selected node change.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub tvColumnsAndVars_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvColumnsAndVars.AfterSelect
        Try
            ''''check if this is a valid column 
            If Not e.Node.Tag Is Nothing Then
                ' Folder nodes carry a Nothing Tag, so selecting one leaves the label unchanged;
                ' variable and connection nodes show their Tag string unchanged.
                If TypeOf e.Node.Tag Is ExpressionEngine.ExpressionFieldInfo Then
                    Me.lblColInfo.Text = GetColDesc(CType(e.Node.Tag, ExpressionEngine.ExpressionFieldInfo))
                Else
                    Me.lblColInfo.Text = e.Node.Tag.ToString
                End If
            End If
        Catch ex As Exception
            '''swallow it
        End Try
    End Sub
#End Region

#Region "Public Events"
    Public Event OnNodeDragStart(ByVal sender As Object, ByVal e As ItemDragEventArgs)
#End Region

#Region "Event Handlers"

    Private Sub tvColumnsAndVars_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles tvColumnsAndVars.ItemDrag
        Try
            ' Handlers run inside RaiseEvent, so an exception thrown by a host's drag handler
            ' lands here and is reported through MessageHandler.ShowErrorMessage.
            RaiseEvent OnNodeDragStart(sender, e)
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub
#End Region

End Class
