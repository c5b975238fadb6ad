' Loads a function catalogue from an embedded XML resource into a tree view and shows help for the
' selected function. LoadFunctions parses the function definitions into an uppercase-keyed
' dictionary. It then groups them by category and builds an "<All Functions>" folder followed by
' one folder per category. Copies of the first folder's children and of all top-level nodes are
' kept so that typing in the name box can swap the tree for a flat "Search Results" folder, and
' clearing the box puts the full tree back. Selection renders the function's memo as RTF, while
' double-click and drag are passed to the host as events.
Imports DevExpress.XtraEditors.TextEditController

Public Class FunctionBrowser
    Dim iAutoSourceText As New AutoCompleteStringCollection()

    ''' <summary>
    ''' Casts the TextEdit's first child control to its inner mask box and sets autocomplete on it;
    ''' passing Nothing for coll leaves the existing custom source in place.
    ''' </summary>
    Private Sub SetupAutoComplete(textBox As DevExpress.XtraEditors.TextEdit, sourceMode As AutoCompleteSource, textMode As AutoCompleteMode, coll As AutoCompleteStringCollection)

        Dim innerTextBox As DevExpress.XtraEditors.TextBoxMaskBox = CType(textBox.Controls(0), DevExpress.XtraEditors.TextBoxMaskBox)

        innerTextBox.AutoCompleteMode = textMode
        innerTextBox.AutoCompleteSource = sourceMode
        If coll IsNot Nothing Then
            innerTextBox.AutoCompleteCustomSource = coll
        End If

    End Sub

    Sub New()
        InitializeComponent()
        ' Any failure while styling the tree is swallowed so the control can still be constructed.
        Try
            ControlsHelper.SetupTreeView(Me.tvFunctions, ControlsHelper.SmallImageList, True, True)

        Catch ex As Exception

        End Try
        
    End Sub

    Dim iAggrFunctions As Boolean
    ''' <summary>
    ''' The flags must be stored before loading because LoadCategories reads them to drop categories
    ''' and functions; clearing first keeps a reload from adding a second set of folders.
    ''' </summary>
    Public Sub LoadUI(pShowAggrFunctions As Boolean, pShowDataFlowFunctions As Boolean)
        iAggrFunctions = pShowAggrFunctions
        iDataFlowFunctions = pShowDataFlowFunctions
        Me.tvFunctions.Nodes.Clear()

        
        LoadFunctions(GetFunctionXML())
    End Sub

    Public Function GetFunctionXML() As String
        Return My.Resources.AdvFunctions
    End Function

    Dim iSubNodes As List(Of TreeNode)
    Dim iallNodes As List(Of TreeNode)
    ''' <summary>
    ''' An empty or null string leaves the tree empty and the saved node lists as they were, so
    ''' searching and resetting then find nothing to work with.
    ''' </summary>
    Public Sub LoadFunctions(funxml As String)
        Dim dic As SortedDictionary(Of String, FunctionInfo)
        Dim catDic As SortedDictionary(Of String, ArrayList)
        Dim dicAll As SortedDictionary(Of String, FunctionInfo) = Nothing
        Dim XMLDoc As Xml.XmlDocument

        If Not (String.IsNullOrEmpty(funxml)) Then
            XMLDoc = New Xml.XmlDocument
            ' Stops the parser from resolving external resources referenced by the XML.
            XMLDoc.XmlResolver = Nothing

            XMLDoc.LoadXml(funxml)

            ' Functions must be parsed before categories, because category entries are looked up
            ' in this dictionary by uppercase name.
            dic = CreateFunctions(XMLDoc)
            catDic = LoadCategories(XMLDoc, dic, dicAll)

            LoadTreeView(dic, catDic, dicAll)

            ' Nodes(0) is the "<All Functions>" folder, since LoadTreeView adds it first; search
            ' scans only these copies, so each function is matched once rather than once per
            ' category.
            iSubNodes = CloneNodes(Me.tvFunctions.Nodes(0).Nodes)
            iallNodes = CloneNodes(Me.tvFunctions.Nodes)


        End If

    End Sub

    Private Function CloneNodes(nodes As TreeNodeCollection) As List(Of TreeNode)
        Dim lst As New List(Of TreeNode)

        For Each nd As TreeNode In nodes
            lst.Add(nd.Clone)
        Next

        Return lst

    End Function


    ''' <summary>
    ''' Returns category name to its list of FunctionInfo in XML order, and fills dicAll through
    ''' ByRef with every function named in any category except the two "&lt;All ...&gt;" ones, keyed
    ''' by the name as written, first occurrence kept.
    ''' </summary>
    Private Function LoadCategories(XMLDoc As Xml.XmlDocument, dic As SortedDictionary(Of String, FunctionInfo), ByRef dicAll As SortedDictionary(Of String, FunctionInfo)) As SortedDictionary(Of String, ArrayList)

        Dim catDic = New SortedDictionary(Of String, ArrayList)


        'Load Cats
        Dim allNodes As Xml.XmlNodeList = XMLDoc.SelectNodes("/data/categories/cat")
        dicAll = New SortedDictionary(Of String, FunctionInfo)



        For Each node As Xml.XmlNode In allNodes

            Dim fncArr As New ArrayList
            Dim catName As String = GetAttrValSafe(node, "name").ToString

            ' Matching is case-insensitive on a substring, so a category called "Aggregation
            ' Functions" or "AGGREGATION" is skipped when aggregates are turned off.
            If Not iAggrFunctions Then
                If catName.ToLower().Contains("aggregation") Then
                    Continue For
                End If
            End If


            For Each fnNode As Xml.XmlNode In node.ChildNodes

                ' A function without the DataFlowFunction attribute is always kept; one marked
                ' true is dropped unless data-flow functions were requested.
                Dim bln As Object = GetAttrValSafe(fnNode, "DataFlowFunction")

                If bln IsNot Nothing Then
                    If Convert.ToBoolean(bln) AndAlso Not iDataFlowFunctions Then
                        Continue For
                    End If
                End If


                Dim fnName As String = GetAttrValSafe(fnNode, "name").ToString
                Dim fn As FunctionInfo
                ' The uppercase key is tried first because CreateFunctions stores every key in
                ' uppercase; a name that is still not found gets a placeholder FunctionInfo so it
                ' still appears in the tree.
                If Not String.IsNullOrEmpty(fnName) AndAlso dic.ContainsKey(fnName.ToUpper()) Then
                    fn = dic.Item(fnName.ToUpper())
                    fncArr.Add(fn)
                ElseIf Not String.IsNullOrEmpty(fnName) AndAlso dic.ContainsKey(fnName) Then
                    fn = dic.Item(fnName)
                    fncArr.Add(fn)
                Else
                    fn = New FunctionInfo(fnName, "")
                    fncArr.Add(fn)
                End If

                ' Compared in uppercase, so "<all operators>" is also kept out of the
                ' all-functions list.
                If catName.ToUpper() <> "<ALL OPERATORS>" AndAlso catName.ToUpper() <> "<ALL CONSTANTS>" Then
                    If Not dicAll.ContainsKey(fnName) Then
                        dicAll.Add(fnName, fn)
                    End If

                End If

            Next

            ' SortedDictionary.Add throws on a repeated key, so two categories with the same name
            ' abort the whole load.
            catDic.Add(catName, fncArr)

        Next

        Return catDic

    End Function

    ''' <summary>
    ''' Keys are uppercased names, so "Sum" and "SUM" count as one function and only the first
    ''' definition's children are read.
    ''' </summary>
    Private Function CreateFunctions(XMLDoc As Xml.XmlDocument) As SortedDictionary(Of String, FunctionInfo)
        Dim lstClsFcns As New SortedDictionary(Of String, FunctionInfo)

        Dim TArray As Xml.XmlNodeList = XMLDoc.SelectNodes("/data")

        TArray = XMLDoc.SelectNodes("/data/functions/fun")

        For Each node As Xml.XmlNode In TArray

            Dim f As New FunctionInfo
            f.Name = node.Attributes.Item("name").Value

            If Not lstClsFcns.ContainsKey(f.Name.ToUpper()) Then
                lstClsFcns.Add(f.Name.ToUpper(), f)
                For Each childNode As Xml.XmlNode In node.ChildNodes
                    Select Case childNode.Name

                        Case "desc"
                            f.Desc = childNode.InnerText
                        Case "syntax"
                            f.syntax = childNode.InnerText
                        Case "speedrank"
                            f.SpeedRankInfo = New InfoBase("", childNode.InnerText)
                        Case "parameters"
                            f.parameters = New List(Of FunctionParaInfo)
                            For Each paramNode As Xml.XmlNode In childNode.ChildNodes

                                f.parameters.Add(New FunctionParaInfo(GetAttrValSafe(paramNode, "name").ToString, paramNode.InnerText, GetAttrValSafe(paramNode, "type").ToString, GetAttrValSafe(paramNode, "isoptional").ToString, GetAttrValSafe(paramNode, "defval").ToString))


                            Next
                        Case "return"
                            f.ReturnVal = childNode.InnerText
                        ' See-also links resolve only against functions already added, meaning
                        ' earlier ones in document order or the function itself; links to later or
                        ' unknown functions are dropped silently.
                        Case "seealso"
                            f.seealso = New List(Of FunctionInfo)
                            For Each seeNode As Xml.XmlNode In childNode.ChildNodes

                                Dim fnName As String = GetAttrValSafe(seeNode, "name").ToString

                                If Not String.IsNullOrEmpty(fnName) Then
                                    If lstClsFcns.ContainsKey(fnName.ToUpper()) Then
                                        f.seealso.Add(lstClsFcns.Item(fnName.ToUpper()))
                                    End If


                                End If

                            Next
                        Case "examples"
                            f.examples = New List(Of InfoBase)
                            For Each exampNode As Xml.XmlNode In childNode.ChildNodes

                                f.examples.Add(New InfoBase("", exampNode.InnerText))


                            Next
                    End Select
                Next

            End If

        Next




        Return lstClsFcns

    End Function

    ''' <summary>
    ''' Folder labels carry item counts, e.g. a category holding 3 functions is shown as "Name (3)".
    ''' Category folders follow dictionary key order, and functions inside each keep XML order.
    ''' </summary>
    Private Sub LoadTreeView(dic As SortedDictionary(Of String, FunctionInfo), cats As SortedDictionary(Of String, ArrayList), dicAll As SortedDictionary(Of String, FunctionInfo))

        Dim node As TreeNode = ControlsHelper.AddTreeNode(Me.tvFunctions.Nodes, "<All Functions> (" & dicAll.Values.Count & ")", Nothing, "closedfolder", "openfolder", "")

        For Each key As FunctionInfo In dicAll.Values

            ' Tagging the node with its FunctionInfo is what lets AfterSelect tell function nodes
            ' from folders, whose tag is Nothing.
            ControlsHelper.AddTreeNode(node.Nodes, key.Name, key, "function", "function", "")

        Next
        For Each key As KeyValuePair(Of String, ArrayList) In cats

            Dim cnt As Integer = key.Value.Count
            node = ControlsHelper.AddTreeNode(Me.tvFunctions.Nodes, key.Key & " (" & cnt & ")", Nothing, "closedfolder", "openfolder", "")
            Dim temp = key.Value

            For Each fn As FunctionInfo In temp

                Dim n = ControlsHelper.AddTreeNode(node.Nodes, fn.Name, fn, "function", "function", "")

            Next

        Next



    End Sub

    ''' <summary>
    ''' Returns Object: the attribute value, or Nothing when the attribute is missing or the node
    ''' has no attribute collection, as with text nodes, where the exception is caught.
    ''' </summary>
    Public Function GetAttrValSafe(nd As Xml.XmlNode, attrname As String)

        Try

            Dim result As Xml.XmlAttribute = nd.Attributes.Item(attrname)

            If result Is Nothing Then
                Return Nothing
            End If


            Return result.Value

        Catch ex As Exception
            Return Nothing
        End Try
    End Function


    Public Event DoubleClickNode(ByVal sender As Object, ByVal e As NodeClickArgs)

    Private Sub tvFunctions_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles tvFunctions.AfterSelect
        Try
            ' Folder nodes and anything that is not a FunctionInfo fall through and clear the help
            ' pane.
            If e.Node.Tag IsNot Nothing Then
                If TypeOf e.Node.Tag Is FunctionInfo Then
                    Dim fn As FunctionInfo = CType(e.Node.Tag, FunctionInfo)

                    ' GetMemo marks headings with <b>. These become RTF bold, preceded by two
                    ' line breaks.
                    Dim str As String = fn.GetMemo().Replace("<b>", "\line \line \b ")
                    str = str.Replace("</b>", "\b0")
                    ' Adds a space after every colon, including colons inside descriptions and
                    ' examples.
                    str = str.Replace(":", ": ")
                    ' The syntax text goes into the RTF unescaped, ahead of the memo, and the
                    ' closing brace ends the group opened by the header.
                    Me.RichTextBox1.Rtf = "{\rtf1\ansi\deff0" & fn.syntax & str & "}"


                    Exit Sub
                End If
            End If

            RichTextBox1.Rtf = ""
        Catch ex As Exception

        End Try


    End Sub


    Private Sub DoubleClicked(sender As Object, e As EventArgs) Handles tvFunctions.DoubleClick
        Try
            ' Only nodes with a parent raise the event, so double-clicking a top-level folder,
            ' including "Search Results", does nothing; a click with no selection throws and is
            ' swallowed.
            If Not (tvFunctions.SelectedNode.Parent Is Nothing) Then

                RaiseEvent DoubleClickNode(sender, New NodeClickArgs(tvFunctions.SelectedNode))
            End If


        Catch ex As Exception

        End Try
    End Sub

    Private Sub tvFunctions_ItemDrag(sender As Object, e As ItemDragEventArgs) Handles tvFunctions.ItemDrag
        Try
            ' Errors from the host's handler are shown to the user rather than swallowed.
            RaiseEvent OnNodeDragStart(sender, e)

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    Public Event OnNodeDragStart(ByVal sender As Object, ByVal e As ItemDragEventArgs)

    ''' <summary>
    ''' Rebuilds the pane's plain text with a newline after every line and shows it in a copy
    ''' dialog.
    ''' </summary>
    Private Sub CopyToClipboard(sender As Object, e As EventArgs) Handles cmdPopup.Click
        Try

            Dim msgForm As New CopyMessageForm
            Dim sb As New Text.StringBuilder
            For Each s As String In RichTextBox1.Lines

                sb.Append(s & Environment.NewLine)

            Next
            msgForm.Message = sb.ToString
            Dim dr As DialogResult = msgForm.ShowDialog()

        Catch ex As Exception

        End Try
    End Sub

    Dim iDataFlowFunctions As Boolean

    Private Sub FunctionNameTextbox_TextChanged(sender As Object, e As EventArgs) Handles FunctionNameTextbox.TextChanged
        ' Whitespace-only input counts as empty and restores the full tree instead of searching.
        If FunctionNameTextbox.Text.Trim.Length = 0 Then
            ReSetTreeView()

            Exit Sub
        End If

        tvFunctions.Nodes.Clear()

        Dim searchNode As TreeNode = ControlsHelper.AddTreeNode(Me.tvFunctions.Nodes, "Search Results", Nothing, "closedfolder", "openfolder", "")
        Dim lstSearchNode As New List(Of TreeNode)

        ' If LoadFunctions never ran, iSubNodes is Nothing and this loop throws.
        For Each tn As TreeNode In iSubNodes

            Dim lst = ResursiveTextear(tn, FunctionNameTextbox.Text)

            If lst.Count > 0 Then

                lstSearchNode.AddRange(lst)

            End If


        Next

        ' Matches are flattened under one folder, so a function nested at any depth appears as a
        ' direct child of "Search Results".
        searchNode.Nodes.AddRange(lstSearchNode.ToArray)
        searchNode.Expand()

    End Sub

    Private Sub ReSetTreeView()
        Try

            FunctionNameTextbox.Text = String.Empty
            tvFunctions.Nodes.Clear()
            ' The saved node objects themselves are added rather than fresh copies, so the same
            ' instances return on every reset; if nothing was loaded the exception is swallowed.
            tvFunctions.Nodes.AddRange(iallNodes.ToArray)
            tvFunctions.Nodes(0).Expand()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Depth-first walk returning every node whose text contains pName, ignoring case, with a
    ''' parent listed before its children, e.g. "add" matches "ADD" and "DateAdd".
    ''' </summary>
    Private Function ResursiveTextear(TNode As TreeNode, pName As String) As List(Of TreeNode)

        Dim lst As New List(Of TreeNode)
        If TNode Is Nothing Then
            Return lst
        End If

        If TNode.Text.ToUpper.Contains(pName.ToUpper) Then
            lst.Add(TNode)
        End If

        For Each nd As TreeNode In TNode.Nodes
            Dim res = ResursiveTextear(nd, pName)
            If res.Count > 0 Then
                lst.AddRange(res)
            End If
        Next


        Return lst

    End Function

    ''' <summary>
    ''' Clears the filter and restores the full tree.
    ''' </summary>
    Private Sub FunctionNameTextbox_LinkClicked(sender As Object, e As DevExpress.XtraEditors.Controls.OpenLinkEventArgs)
        ReSetTreeView()
    End Sub
End Class
