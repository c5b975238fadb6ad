' Presents a browsable catalog of functions in a tree. LoadUI reads an XML resource;
' GetFunctionListFromXML turns its function entries into FunctionInfo records keyed by upper-case
' name, and GetCatListFromXML groups them by category while applying the aggregation and data-flow
' filters. LoadFunctionsAndCategoriesTree then adds an "<All Functions>" folder followed by one
' folder per category, and LoadFunctions snapshots the resulting nodes. Selecting a function node
' renders its syntax and description as RTF, and typing in the search box swaps the tree for a
' flat result folder built from the snapshot, which clearing restores. Double-click and drag are
' forwarded to the host through events.
Imports ZENMEFEN.Common.Base
Imports System.Collections.ObjectModel
Imports DevExpress.XtraEditors
Imports System.Text
Imports DevExpress.XtraEditors.Controls


Public Class FunctionBrowser
    Dim _functionNames As New AutoCompleteStringCollection
    ''' <summary>
    ''' Clones of the children of the "&lt;All Functions&gt;" folder, taken after loading; the
    ''' search box matches against these instead of the live tree, which the search clears.
    ''' </summary>
    Dim _functionNodes As List(Of TreeNode)
    ''' <summary>
    ''' Clones of every root folder as first built, re-added to the tree by ClearSearch.
    ''' </summary>
    Dim _originalNodes As List(Of TreeNode)
    ''' <summary>
    ''' Filters read by GetCatListFromXML, so LoadUI must set them before the category list is
    ''' parsed.
    ''' </summary>
    Dim _showAggrFunctions As Boolean
    Dim _showDataflowFunctions As Boolean

    Public Sub New()

        InitializeComponent()
        Try
            ' Failures while configuring the tree are ignored, so the control is still created
            ' without that setup.
            ControlsHelper.SetupTreeView(tvFunctions, ControlsHelper.SmallImageList, True, True)

        Catch ex As Exception

        End Try

    End Sub
    Private Sub SetAutoCompleteMode(ByVal txtEdit As TextEdit, ByVal iAutoCompleteSource As AutoCompleteSource, ByVal iAutoCompleteMode As AutoCompleteMode, ByVal source As AutoCompleteStringCollection)

        ' Assumes the DevExpress editor hosts its inner mask box as its first child control; the
        ' auto-complete settings go on that inner box.
        Dim textMaskBox As TextBoxMaskBox = txtEdit.Controls(0)
        textMaskBox.AutoCompleteMode = iAutoCompleteMode
        textMaskBox.AutoCompleteSource = iAutoCompleteSource
        ' A null source keeps whatever custom list the box already had.
        If Not source Is Nothing Then
            textMaskBox.AutoCompleteCustomSource = source
        End If
    End Sub
    Public Sub LoadUI(ByVal pShowAggrFunctions As Boolean, ByVal pShowDataFlowFunctions As Boolean)
        _showAggrFunctions = pShowAggrFunctions
        _showDataflowFunctions = pShowDataFlowFunctions
        ' Clearing first means a repeated call rebuilds the tree instead of appending a second set
        ' of folders.
        tvFunctions.Nodes.Clear()
        Dim xml As String = GetFunctionXML()
        LoadFunctions(xml)
    End Sub
    Public Function GetFunctionXML() As String
        Return My.Resources.AdvFunctions
    End Function

    Public Sub LoadFunctions(ByVal funxml As String)

        ' A null or empty string leaves the tree and both snapshots untouched.
        If Not String.IsNullOrEmpty(funxml) Then

            'Populate the helper class atributes Name, Categories, Functions, Operators based on the XMLDoc scructure.  The fucntions
            '  are populated first. And then Categories, Operators
            Dim xmlDoc As New Xml.XmlDocument
            xmlDoc.LoadXml(funxml)
            Dim allFunctionsList As SortedDictionary(Of String, FunctionInfo) = Nothing
            Dim functionList As SortedDictionary(Of String, FunctionInfo) = GetFunctionListFromXML(xmlDoc)
            ' Functions must be parsed before categories, because each category entry is resolved
            ' against functionList; allFunctionsList is filled through the ByRef parameter as a
            ' by-product.
            Dim catList As SortedDictionary(Of String, ArrayList) = GetCatListFromXML(xmlDoc, functionList, allFunctionsList)

            LoadFunctionsAndCategoriesTree(functionList, catList, allFunctionsList)

            ' Nodes(0) is the "<All Functions>" folder because LoadFunctionsAndCategoriesTree adds
            ' it first; cloning keeps the snapshots separate from later changes to the displayed
            ' nodes.
            _functionNodes = CreateNodesClone(tvFunctions.Nodes(0).Nodes)
            _originalNodes = CreateNodesClone(tvFunctions.Nodes)

        End If

    End Sub

    'Clone each node in the collection and put it into the list
    Private Function CreateNodesClone(ByVal nodes As TreeNodeCollection) As List(Of TreeNode)
        Dim result As New List(Of TreeNode)

        For Each t As TreeNode In nodes
            result.Add(DirectCast(t.Clone, TreeNode))
        Next

        Return result
    End Function

    Private Function GetCatListFromXML(ByVal xmlDoc As Xml.XmlDocument, ByVal funList As SortedDictionary(Of String, FunctionInfo), ByRef retAllFunctions As SortedDictionary(Of String, FunctionInfo)) As SortedDictionary(Of String, ArrayList)
        Dim retList As New SortedDictionary(Of String, ArrayList)
        Dim nodeList As Xml.XmlNodeList
        Dim allF As New SortedDictionary(Of String, FunctionInfo)
        nodeList = xmlDoc.SelectNodes("/data/categories/cat")
        Dim vl9 As String
        For Each node As Xml.XmlNode In nodeList
            Dim l As New ArrayList()

            ' With aggregation hidden, any category whose name contains "aggregation" in any case,
            ' such as "Aggregation Functions", is skipped whole.
            Dim key As String = GetAttrValSafe(node, "name").ToString
            If Not (_showAggrFunctions = False AndAlso key.ToLower.Contains("aggregation")) Then

                For Each childNode As Xml.XmlNode In node.ChildNodes
                    Dim dataFlowFunctionAttr As Object = GetAttrValSafe(childNode, "DataFlowFunction")
                    ' An entry is left out only when it carries DataFlowFunction set to true and
                    ' data-flow functions are hidden; Convert.ToBoolean accepts "true" or "false"
                    ' in any case and throws on other text.
                    If dataFlowFunctionAttr IsNot Nothing Then
                        Dim dataFlowFunction As Boolean = Convert.ToBoolean(dataFlowFunctionAttr)
                        If dataFlowFunction AndAlso Not _showDataflowFunctions Then
                            Continue For ' Skip adding the node for the current iteration
                        End If
                    End If
                    vl9 = GetAttrValSafe(childNode, "name").ToString
                    Dim val9 As FunctionInfo
                    ' Lookup tries the upper-case key first, matching how GetFunctionListFromXML
                    ' stores names, then the name as written; a name found in neither still gets a
                    ' placeholder FunctionInfo with an empty second argument, so the category
                    ' lists it.
                    If Not String.IsNullOrEmpty(vl9) AndAlso funList.ContainsKey(vl9.ToUpper()) Then
                        val9 = funList(vl9.ToUpper())
                        l.Add(val9)
                    ElseIf Not String.IsNullOrEmpty(vl9) AndAlso funList.ContainsKey(vl9) Then
                        val9 = funList(vl9)
                        l.Add(val9)
                    Else
                        val9 = New FunctionInfo(vl9, "")
                        l.Add(val9)
                    End If


                    ' The combined list skips the two operator and constant categories and keys by
                    ' the name as written, so the first occurrence of a name across categories
                    ' wins and later ones are not added again.
                    If key.ToUpper() <> "<ALL OPERATORS>" AndAlso key.ToUpper() <> "<ALL CONSTANTS>" AndAlso Not allF.ContainsKey(vl9) Then

                        allF.Add(vl9, val9)

                    End If
                Next

                ' A category name repeated in the XML makes this Add throw, since SortedDictionary
                ' rejects duplicate keys.
                retList.Add(key, l)
            End If
        Next

        ' Returned through the ByRef parameter because the method's return value already carries
        ' the per-category lists.
        retAllFunctions = allF
        Return retList
    End Function


    Private Function GetFunctionListFromXML(ByVal xmlDoc As Xml.XmlDocument) As SortedDictionary(Of String, FunctionInfo)
        Dim l As New SortedDictionary(Of String, FunctionInfo)
        Dim nodeList As Xml.XmlNodeList = xmlDoc.SelectNodes("/data")
        nodeList = xmlDoc.SelectNodes("/data/functions/fun")

        For Each n As Xml.XmlNode In nodeList
            Dim fi As New FunctionInfo()
            fi.Name = n.Attributes("name").Value

            ' Keys are upper-cased, so "Sum" and "SUM" collide; only the first entry in document
            ' order is parsed, and later duplicates are skipped together with their child
            ' elements.
            If Not l.ContainsKey(fi.Name.ToUpper()) Then
                l.Add(fi.Name.ToUpper(), fi)
                For Each cn As Xml.XmlNode In n.ChildNodes
                    If cn.Name = "desc" Then
                        fi.Desc = cn.InnerText
                    ElseIf cn.Name = "syntax" Then
                        fi.Syntax = cn.InnerText
                    ElseIf cn.Name = "speedrank" Then
                        fi.SpeedRankInfo = New InfoBase("", cn.InnerText)
                    ElseIf cn.Name = "parameters" Then
                        fi.Parameters = New List(Of FunctionParaInfo)()
                        For Each param As Xml.XmlNode In cn.ChildNodes
                            fi.Parameters.Add(New FunctionParaInfo(GetAttrValSafe(param, "name").ToString, param.InnerText, GetAttrValSafe(param, "type").ToString, GetAttrValSafe(param, "isoptional").ToString, GetAttrValSafe(param, "defval").ToString))
                        Next
                    ElseIf cn.Name = "return" Then
                        fi.ReturnVal = cn.InnerText
                    ElseIf cn.Name = "seealso" Then
                        fi.SeeAlso = New List(Of FunctionInfo)()
                        For Each funcNode As Xml.XmlNode In cn.ChildNodes
                            Dim vl9 As String = GetAttrValSafe(funcNode, "name").ToString
                            ' See-also links resolve only against functions already added to l, so
                            ' a reference to a function defined later in the XML, or to an unknown
                            ' name, is left out.
                            If Not String.IsNullOrEmpty(vl9) AndAlso l.ContainsKey(vl9.ToUpper()) Then
                                fi.SeeAlso.Add(l(vl9.ToUpper()))
                            End If
                        Next
                    ElseIf cn.Name = "examples" Then
                        fi.Examples = New List(Of InfoBase)()
                        For Each childnode As Xml.XmlNode In cn.ChildNodes
                            fi.Examples.Add(New InfoBase("", childnode.InnerText))
                        Next
                    End If
                Next
            End If
        Next
        Return l
    End Function


    Private Sub LoadFunctionsAndCategoriesTree(ByVal funList As SortedDictionary(Of String, FunctionInfo), ByVal catList As SortedDictionary(Of String, ArrayList), ByVal allFunctionsList As SortedDictionary(Of String, FunctionInfo))
        ' The "<All Functions>" folder is added first, which LoadFunctions and ClearSearch rely on
        ' when they use Nodes(0); its label carries the count, e.g. 42 collected functions gives
        ' "<All Functions> (42)".
        Dim tn As TreeNode = ControlsHelper.AddTreeNode(tvFunctions.Nodes, "<All Functions> (" & allFunctionsList.Values.Count & ")", Nothing, "closedfolder", "openfolder", "")
        For Each fi As FunctionInfo In allFunctionsList.Values
            ControlsHelper.AddTreeNode(tn.Nodes, fi.Name, fi, "function", "function", "")
        Next
        ' Categories appear in the dictionary's sorted key order, each labelled with its entry
        ' count, placeholders included; a category whose entries were all filtered out still shows
        ' as "Name (0)".
        For Each kp As KeyValuePair(Of String, ArrayList) In catList
            Dim count As Integer = kp.Value.Count
            tn = ControlsHelper.AddTreeNode(tvFunctions.Nodes, kp.Key & " (" & count & ")", Nothing, "closedfolder", "openfolder", "")
            For Each f As FunctionInfo In kp.Value
                ControlsHelper.AddTreeNode(tn.Nodes, f.Name, f, "function", "function", "")
            Next
        Next
    End Sub

    ''' <summary>
    ''' This function access the value of the attnibute of the given node given the attritubeName
    ''' </summary>
    ''' <param name="nd">node object having the atrribute</param>
    ''' <param name="attrname">attribute name to query</param>
    ''' <returns>null if attribute not found</returns>
    ''' <remarks></remarks>
    Public Function GetAttrValSafe(ByVal nd As Xml.XmlNode, ByVal attrname As String) As Object
        Try
            ' Nodes other than elements, such as text or comment children met while iterating
            ' ChildNodes, have no attribute collection; the resulting exception is caught below
            ' and also yields Nothing.
            Dim attr As Xml.XmlAttribute = nd.Attributes(attrname)

            If attr Is Nothing Then
                Return Nothing
            Else
                Return attr.Value
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Private Sub tvFunctions_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvFunctions.AfterSelect
        Try
            ' Only function nodes carry a FunctionInfo tag; folder and search-container nodes have
            ' Nothing and clear the pane.
            If e.Node.Tag IsNot Nothing AndAlso TypeOf (e.Node.Tag) Is FunctionInfo Then
                Dim fi As FunctionInfo = DirectCast(e.Node.Tag, FunctionInfo)
                Dim strmemo As String = fi.GetMemo
                ' Turns the memo's <b> markers into RTF: each bold section starts after two line
                ' breaks and the \b0 control word ends it; a space is also added after every
                ' colon.
                strmemo = strmemo.Replace("<b>", "\line \line \b ")
                strmemo = strmemo.Replace("</b>", "\b0")
                strmemo = strmemo.Replace(":", ": ")
                ' Syntax is inserted as raw RTF after the header, so any RTF control text in it is
                ' interpreted; if the assembled text is rejected, the exception is swallowed and
                ' the previous text stays.
                RichTextBox1.Rtf = "{\rtf1\ansi\deff0" & fi.Syntax & strmemo & "}"

            Else
                RichTextBox1.Rtf = ""
            End If
        Catch ex As Exception
            'Swallow error
        End Try
    End Sub

    Public Event DoubleClickNode(ByVal sender As Object, ByVal e As NodeClickArgs)

    Private Sub tvFunctions_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tvFunctions.DoubleClick
        Try
            ' Only nodes with a parent raise the event, so top-level folders are ignored; with
            ' nothing selected the property access throws and the handler quietly exits.
            Dim tntag As Object = tvFunctions.SelectedNode.Parent
            If tntag Is Nothing Then
                Exit Sub
            End If
            RaiseEvent DoubleClickNode(sender, New NodeClickArgs(tvFunctions.SelectedNode))

        Catch ex As Exception

        End Try
    End Sub

    Public Event OnNodeDragStart(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs)
    Private Sub treeView_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles tvFunctions.ItemDrag
        Try
            RaiseEvent OnNodeDragStart(sender, e)
        Catch ex As Exception
            ' Exceptions from the host's drag handler surface here, since RaiseEvent runs
            ' subscribers synchronously.
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    Private Sub cmdPopup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPopup.Click

        Try

            Dim form As CopyMessageForm = New CopyMessageForm()
            Dim sBuilder As StringBuilder = New StringBuilder()

            ' Lines strips the RTF formatting, so the popup receives plain text with a line ending
            ' after each line, the last one included.
            For Each s As String In Me.RichTextBox1.Lines
                sBuilder.Append(s & Environment.NewLine)
            Next

            form.Message = sBuilder.ToString()
            form.ShowDialog()

        Catch ex As Exception

        End Try

    End Sub

    Private Sub FunctionNameTextbox_TextChanged(sender As Object, e As EventArgs) Handles FunctionNameTextbox.TextChanged
        ' Whitespace-only input counts as empty and restores the full tree.
        If FunctionNameTextbox.Text.Trim.Length = 0 Then
            ClearSearch()
        Else
            tvFunctions.Nodes.Clear()

            Dim resultsContainer As TreeNode = ControlsHelper.AddTreeNode(tvFunctions.Nodes, "Search Results", Nothing, "closedfolder", "openfolder", "")
            Dim searchResults As New List(Of TreeNode)
            ' Searches the snapshot of <All Functions> children rather than the displayed tree,
            ' which has just been cleared; matching nodes are added as found, not copied.
            For Each n As TreeNode In Me._functionNodes
                Dim searchResult As List(Of TreeNode) = FindFunctions(n, FunctionNameTextbox.Text)
                If searchResult.Count > 0 Then
                    searchResults.AddRange(searchResult)
                End If
            Next

            resultsContainer.Nodes.AddRange(searchResults.ToArray)
            resultsContainer.Expand()

        End If
    End Sub

    Private Function FindFunctions(ByVal root As TreeNode, ByVal searchText As String) As List(Of TreeNode)
        Dim result As New List(Of TreeNode)
        If root Is Nothing Then Return result

        ' Case-insensitive substring match, checked on a node before its children, so results come
        ' out depth-first in tree order; e.g. "sum" matches both "SUM" and "DSUM".
        If root.Text.ToUpper.Contains(searchText.ToUpper) Then
            result.Add(root)
        End If

        For Each n As TreeNode In root.Nodes
            Dim searchResult As List(Of TreeNode) = FindFunctions(n, searchText)
            If searchResult.Count > 0 Then
                result.AddRange(searchResult)
            End If
        Next

        Return result
    End Function

    Private Sub ClearSearch()
        Try
            FunctionNameTextbox.Text = String.Empty
            tvFunctions.Nodes.Clear()
            ' Re-adds the stored root folders and expands the first one, the <All Functions>
            ' folder.
            tvFunctions.Nodes.AddRange(Me._originalNodes.ToArray)
            tvFunctions.Nodes(0).Expand()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Delegates to ClearSearch, which also empties the search box.
    ''' </summary>
    Private Sub ClearButton_OpenLink(sender As Object, e As OpenLinkEventArgs)
        ClearSearch()
    End Sub
End Class
