' Shows an expression editor's inputs as a tree with three roots: variables, connection managers
' and input columns. Double-clicks and drags on nodes are passed on through the DoubleClickNode
' and OnNodeDragStart events. LoadUI clears the tree and adds the roots in the order Variables,
' Connections, Columns, keeping its inputs in fields. RefreshTreeForUsedCols later matches the
' Columns root against a new field list by qualified name. Selecting a node puts its tag in the
' info label: a formatted description for columns, or the tag's text for anything else.
Imports System.Collections.Generic
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Pipeline
Imports System.Windows.Forms
Imports ZENMEFEN.ExpressionEngine


''' <summary>
''' Tree view with the root nodes "Variables" (user and system variables), "Connections" and "Columns".
''' </summary>
''' <remarks></remarks>
Public Class ColumnBrowser
    Inherits System.Windows.Forms.UserControl

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        'Set up the tree view
        Try
            ' Any failure during tree setup is swallowed, so the control is still constructed.
            ControlsHelper.SetupTreeView(Me.tvColumnsAndVars, ControlsHelper.SmallImageList, True, True)
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Inputs from the most recent LoadUI call.
    ''' </summary>
    Private _inColumns As List(Of ExpressionFieldInfo)
    Private _inVars As Microsoft.SqlServer.Dts.Runtime.Variables
    Private _inConns As Microsoft.SqlServer.Dts.Runtime.Connections

    Public Sub LoadUI(ByVal inColumns As List(Of ExpressionFieldInfo), _
                      ByVal inVars As Microsoft.SqlServer.Dts.Runtime.Variables, _
                      ByVal inConns As Microsoft.SqlServer.Dts.Runtime.Connections)
        _inColumns = inColumns
        _inVars = inVars
        _inConns = inConns

        ' Every call rebuilds the tree from scratch. The Variables and Connections roots are added
        ' even when their list is Nothing, but the Columns root is added only when columns are
        ' given. That is why RefreshTreeForUsedCols may have to create it.
        Me.tvColumnsAndVars.Nodes.Clear()

        LoadVariables(_inVars)
        LoadConnections(_inConns)
        If Not _inColumns Is Nothing Then
            LoadColumns(_inColumns)
        End If
    End Sub

    ''' <summary>
    ''' Builds the image key from two flags. For example, a variable column that is in use gives
    ''' "column_v_used", and a plain unused column gives "column".
    ''' </summary>
    Private Shared Function GetIco(ByVal vCol As ExpressionFieldInfo) As String
        Dim ret As String = "column"
        If vCol.IsVariableColumn Then
            ret = "column_v"
        End If

        If vCol.IsUsed Then
            ret += "_used"
        End If

        Return ret
    End Function

    Public Sub LoadColumns(ByVal inCols As List(Of ExpressionFieldInfo))
        'Add Columns and attach column object
        Dim ndColumn As TreeNode = ControlsHelper.AddTreeNode(Me.tvColumnsAndVars.Nodes, Me.ROOT_NODE_COLUMNS, Nothing, "closedfolder", "openfolder", "")
        'Get the total occurence of a column in all the qualified path
        'in order to find if truncated tree path is needed or not
        'Dictionary -> column name, occurence
        If inCols IsNot Nothing Then
            ' The first pass counts names case-insensitively, so "Amount" and "amount" from
            ' different sources both count under "amount" for a total of 2. varColdict keeps only
            ' the first column seen for each lowercased name.
            Dim varOccurencedict As New Dictionary(Of String, Integer)
            Dim varColdict As New Dictionary(Of String, ExpressionFieldInfo)
            For Each varCol As ExpressionFieldInfo In inCols
                Dim lckey As String = varCol.Name.ToLower()
                If varOccurencedict.ContainsKey(lckey) Then

                    varOccurencedict(lckey) += 1
                Else
                    varColdict.Add(lckey, varCol)
                    varOccurencedict.Add(lckey, 1)
                End If
            Next

            'sorted output
            For Each varCol As ExpressionFieldInfo In inCols
                Dim varKey As String = varCol.Name.ToLower
                Dim varDisplayName As String = varCol.Name
                Dim varQualifiedName As String = varCol.QualifiedName
                Dim varIco As String
                ' A name that occurs more than once is shown by its qualified name so the entries
                ' can be told apart. A unique name is wrapped in brackets when it has
                ' non-alphanumeric characters, so "Order Date" becomes "[Order Date]".
                If varOccurencedict.ContainsKey(varKey) AndAlso varOccurencedict(varKey) > 1 Then
                    varDisplayName = varQualifiedName
                Else
                    If varColdict(varKey).HasNonAlphaNumericInName Then
                        varDisplayName = "[" & varColdict(varKey).Name & "]"
                    End If
                End If
                varIco = GetIco(varCol)

                Try

                    ' The qualified name passed last is the key that RefreshTreeForUsedFields
                    ' looks up with Nodes.ContainsKey. A node that fails to add is skipped and the
                    ' loop continues.
                    ControlsHelper.AddTreeNode(ndColumn.Nodes, varDisplayName, varCol, varIco, varIco, varQualifiedName)
                Catch ex As Exception

                End Try

            Next
            ndColumn.Expand()
        End If
    End Sub

    Public Event DoubleClickNode As DoubleClickNodeEventHandler
    ''' <summary>
    ''' Root nodes have no Parent, so only leaf nodes raise DoubleClickNode. The sender passed on is
    ''' the tree view, not this control.
    ''' </summary>
    Private Sub tvFunctions_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tvColumnsAndVars.DoubleClick
        Try

            If Me.tvColumnsAndVars.SelectedNode Is Nothing OrElse Me.tvColumnsAndVars.SelectedNode.Parent Is Nothing Then
                Return 'Only child nodes can be double clicked for this control.
            End If

            RaiseEvent DoubleClickNode(sender, New NodeClickArgs(Me.tvColumnsAndVars.SelectedNode))

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Adds the Columns root first when LoadUI got no columns, so GetColumnRootNode finds it.
    ''' </summary>
    Public Sub RefreshTreeForUsedCols(ByVal inputFields As List(Of ExpressionFieldInfo))
        ' If inputFields is Nothing, the root may stay Nothing, but RefreshTreeForUsedFields then
        ' does nothing, because it checks inputFields first.
        Dim columnRootNode = GetColumnRootNode()
        If columnRootNode Is Nothing AndAlso inputFields IsNot Nothing Then
            columnRootNode = ControlsHelper.AddTreeNode(Me.tvColumnsAndVars.Nodes, Me.ROOT_NODE_COLUMNS, Nothing, "closedfolder", "openfolder", "")
        End If
        RefreshTreeForUsedFields(inputFields, columnRootNode)
    End Sub

    Private Sub RefreshTreeForUsedFields(ByVal inputFields As List(Of ExpressionFieldInfo), ByVal parentNode As TreeNode)
        If inputFields IsNot Nothing Then
            ' This lookup is keyed by the exact qualified name, not the lowercased name used in
            ' LoadColumns. When a qualified name repeats, Add throws, the error is caught, and the
            ' first column with that name is kept.
            Dim varColDict As New Dictionary(Of String, ExpressionFieldInfo)
            For Each varCol As ExpressionFieldInfo In inputFields
                Try
                    varColDict.Add(varCol.QualifiedName, varCol)
                Catch ex As Exception

                End Try

            Next

            Dim nodesToRemove As New List(Of TreeNode)
            ' The root is looked up again by its text. When called from RefreshTreeForUsedCols,
            ' this is the same node as parentNode.
            Dim varColNode As TreeNode = GetColumnRootNode()

            'mark for removal for all nodes that are no longer used
            For Each varNode As TreeNode In varColNode.Nodes
                Try
                    ' If a node's tag is Nothing or not an ExpressionFieldInfo, the cast or member
                    ' access throws and is caught, so the node is neither removed nor retagged. A
                    ' matched node gets the new field object as its tag, so later selections
                    ' describe current data.
                    Dim varCol As ExpressionFieldInfo = CType(varNode.Tag, ExpressionFieldInfo)
                    If Not varColDict.ContainsKey(varCol.QualifiedName) Then
                        ' Removal is only recorded here, because removing nodes while enumerating
                        ' the same Nodes collection would break the For Each.
                        nodesToRemove.Add(varNode)
                    Else
                        'override tree node coz ref to old col are garbage
                        varNode.Tag = varColDict(varCol.QualifiedName)
                    End If
                Catch ex As Exception

                End Try

            Next
            Dim varNodeFound As Boolean
            For Each varCol As ExpressionFieldInfo In inputFields
                Try
                    ' An existing node keeps the text LoadColumns gave it; only its icons are
                    ' refreshed to reflect the used state.
                    varNodeFound = False
                    'mark existing node as in used
                    If parentNode.Nodes.ContainsKey(varCol.QualifiedName) Then
                        'One of the original node -> no need to edit
                        Dim userNode As TreeNode = parentNode.Nodes(varCol.QualifiedName)
                        userNode.ImageKey = ColumnBrowser.GetIco(varCol)
                        userNode.SelectedImageKey = userNode.ImageKey
                        varNodeFound = True
                    End If

                    If Not varNodeFound Then
                        'An edited node
                        Dim varIco As String = GetIco(varCol)
                        ' A newly added node shows the plain Name. It never gets the qualified or
                        ' bracketed form that LoadColumns would choose for it.
                        ControlsHelper.AddTreeNode(parentNode.Nodes, varCol.Name, varCol, varIco, varIco, varCol.QualifiedName)
                    End If
                Catch ex As Exception

                End Try

            Next
            'delete all not in list
            Try

                ' The Try wraps the whole loop, so one failed removal stops every removal after
                ' it.
                For Each varNode As TreeNode In nodesToRemove
                    parentNode.Nodes.Remove(varNode)
                Next
            Catch ex As Exception

            End Try

        End If
    End Sub

    ''' <summary>
    ''' Matches the root by its exact text. Returns Nothing when no Columns root was added, for
    ''' example after LoadUI with no columns.
    ''' </summary>
    Public Function GetColumnRootNode() As TreeNode
        For Each nd As TreeNode In Me.tvColumnsAndVars.Nodes
            If nd.Text = Me.ROOT_NODE_COLUMNS Then
                Return nd
            End If
        Next
        Return Nothing
    End Function

    Private Const ROOT_NODE_COLUMNS As String = "Columns"
    Private Const ROOT_NODE_VARS As String = "Variables"
    Private Const ROOT_NODE_CONNS As String = "Connections"

    ''' <summary>
    ''' The placeholders are filled out of order: {6}, the lineage ID, appears on the first line
    ''' next to the name. For example, a column named Amount with lineage ID 42 starts
    ''' "&lt;b&gt;Column:&lt;/b&gt; Amount (ID=42, Src=...)".
    ''' </summary>
    Public Function GetColDesc(ByVal vCol As ExpressionFieldInfo) As String
        Dim sRet As String = ""
        sRet &= "<b>Column:</b> {0} (ID={6}, Src={1})" & vbCrLf
        sRet &= "<b>Datatype:</b> {2}" & vbCrLf
        sRet &= "<b>Length:</b> {3}, <b>Precision/Scale:</b> ({4},{5})"

        Return String.Format(sRet, vCol.Name, vCol.SourceComponent, _
                             vCol.DatatypeStr, vCol.Length, vCol.Precision, vCol.Scale, vCol.LineageID)
    End Function

    Private Sub LoadVariablesInternal(ByVal varList As Microsoft.SqlServer.Dts.Runtime.Variables, ByVal ndParent As TreeNode, ByVal sysVar As Boolean)
        Dim strIcon As String

        Dim varEnum As Microsoft.SqlServer.Dts.Runtime.VariableEnumerator = varList.GetEnumerator
        Do While varEnum.MoveNext()
            Dim var As Microsoft.SqlServer.Dts.Runtime.Variable = varEnum.Current
            ' Object-typed variables are always left out of the list.
            If var.DataType <> TypeCode.Object Then 'user probably shouldn't see this
                ' With sysVar False only user variables pass this test, and with True only system
                ' variables. LoadVariables' two calls therefore list user variables before system
                ' ones under the same root.
                If (Not sysVar AndAlso Not var.SystemVariable) OrElse _
                   (sysVar AndAlso var.SystemVariable) Then

                    'Check to see if the value can be converted to a string
                    Try
                        ' A variable whose value is Nothing, or whose ToString throws, is skipped
                        ' rather than shown.
                        var.Value.ToString()
                    Catch ex As Exception
                        Continue Do
                    End Try

                    If var.SystemVariable Then
                        strIcon = "sysvariable"
                    Else
                        strIcon = "variable"
                    End If
                    ' The node text is the expression form "@[" plus the variable's qualified
                    ' name, for example "@[User::Count]". The tag is a plain string such as
                    ' "User::Count [Int32]", which AfterSelect shows in the label.
                    ControlsHelper.AddTreeNode(ndParent.Nodes, "@[" & var.QualifiedName & "]", String.Format("{0} [{1}]", var.QualifiedName, var.DataType.ToString()), strIcon, strIcon, "")
                End If
            End If
        Loop
    End Sub

    Public Sub LoadConnections(ByVal connList As Microsoft.SqlServer.Dts.Runtime.Connections)
        ' The root is added before the Nothing check, so the Connections folder exists even when
        ' no connections are given.
        Dim ndConnection As TreeNode = ControlsHelper.AddTreeNode(Me.tvColumnsAndVars.Nodes, Me.ROOT_NODE_CONNS, Nothing, "closedfolder", "openfolder", "")

        If connList Is Nothing Then
            Exit Sub
        End If

        Dim strIcon As String
        Dim connEnum As Microsoft.SqlServer.Dts.Runtime.ConnectionEnumerator = connList.GetEnumerator
        Do While connEnum.MoveNext
            Dim conn As Microsoft.SqlServer.Dts.Runtime.ConnectionManager = connEnum.Current
            strIcon = "connection"
            ' Connections use the "@@[name]" form, with a tag string of the name followed by the
            ' creation name in brackets.
            ControlsHelper.AddTreeNode(ndConnection.Nodes, "@@[" & conn.Name & "]", String.Format("{0} [{1}]", conn.Name, conn.CreationName), strIcon, strIcon, "")
        Loop
    End Sub

    Public Sub LoadVariables(ByVal varList As Microsoft.SqlServer.Dts.Runtime.Variables)
        Dim ndVariables As TreeNode = ControlsHelper.AddTreeNode(Me.tvColumnsAndVars.Nodes, Me.ROOT_NODE_VARS, Nothing, "closedfolder", "openfolder", "")

        If varList Is Nothing Then
            Exit Sub
        End If

        Me.LoadVariablesInternal(varList, ndVariables, False)
        Me.LoadVariablesInternal(varList, ndVariables, True)
    End Sub


    Private Sub tvColumnsAndVars_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvColumnsAndVars.AfterSelect
        Try
            'Only applies/used for columns
            If Not e.Node.Tag Is Nothing Then
                ' Column nodes carry an ExpressionFieldInfo tag, while variable and connection
                ' nodes carry strings. Root nodes have no tag, so selecting a root leaves the
                ' label unchanged.
                If TypeOf (e.Node.Tag) Is ExpressionFieldInfo Then
                    'Set the Column Information
                    Me.lblColInfo.Text = Me.GetColDesc(CType(e.Node.Tag, ExpressionFieldInfo))
                Else
                    'Any other information 
                    Me.lblColInfo.Text = e.Node.Tag.ToString
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    Public Event OnNodeDragStart As OnNodeDragStartEventHandler

    Private Sub treeViewVariablesFunctions_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles tvColumnsAndVars.ItemDrag
        Try
            RaiseEvent OnNodeDragStart(sender, e)
        Catch ex As Exception
            ' Unlike the other handlers, a failure here is reported to the user instead of being
            ' swallowed.
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' The sender is whatever the raising handler received, which is the tree view.
    ''' </summary>
    Public Delegate Sub DoubleClickNodeEventHandler(ByVal sender As Object, ByVal e As NodeClickArgs)
    Public Delegate Sub OnNodeDragStartEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs)

End Class
