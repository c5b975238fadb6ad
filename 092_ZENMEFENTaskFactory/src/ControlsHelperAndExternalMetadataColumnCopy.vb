' Provides Windows Forms and DevExpress UI helpers, plus a small class that holds the properties
' of one metadata column. Drag-and-drop of text goes from DragOverTextBox or DragDropOnTextBox to
' GetInsertIndex, which turns a screen point into a character index by sending EM_CHARFROMPOS to
' the control. InDummyOperand then widens that index to cover a whole marker-delimited operand, so
' the operand is highlighted or replaced as one unit. The tree helpers create nodes and attach
' event handlers for folder icons, right-click selection and keyboard navigation. The folder
' handlers compare nodes against the shared ICO_ keys and ImgIdx_ indexes, so callers must assign
' those indexes before the handlers run. ExternalMetadataColumnCopy stores a column's name, SSIS
' data type, sizes, code page and flags.
Imports System.Runtime.InteropServices
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper

Module ControlsHelper

#Region " Scroll info structures and functions "

    ''' <summary>
    ''' Image keys used by TreeView_AfterCollapseOrExpand: a node counts as a folder only if its
    ''' SelectedImageKey equals one of these two strings.
    ''' </summary>
    Public Const ICO_CLOSEDFOLDER As String = "closedfolder"
    Public Const ICO_OPENFOLDER As String = "openfolder"
    ''' <summary>
    ''' Image indexes used by TreeList_GetSelectImage. Both are 0 until a caller assigns them, so
    ''' until then any node whose SelectImageIndex is 0 is treated as a folder.
    ''' </summary>
    Public ImgIdx_ClosedFolder As Integer
    Public ImgIdx_OpenFolder As Integer

    Private Const SB_HORZ As Integer = &H0
    Private Const SB_VERT As Integer = &H1
    Private Const SIF_RANGE As Integer = &H1
    Private Const SIF_PAGE As Integer = &H2
    Private Const SIF_POS As Integer = &H4
    ''' <summary>
    ''' Combines the three flags (1 Or 2 Or 4 = 7) so one GetScrollInfo or SetScrollInfo call covers
    ''' range, page and position together.
    ''' </summary>
    Private Const SIF_ALL As Integer = SIF_RANGE Or SIF_PAGE Or SIF_POS

    ''' <summary>
    ''' Field order matches the Win32 SCROLLINFO layout, and cbSize must hold the structure's byte
    ''' size before the call.
    ''' </summary>
    Public Structure SCROLLINFO
        Public cbSize As Integer
        Public fMask As Integer
        Public nMin As Integer
        Public nMax As Integer
        Public nPage As Integer
        Public nPos As Integer
        Public nTrackPos As Integer
    End Structure

    ''' <summary>
    ''' Passed by pointer to EM_CHARFROMPOS when the target is a RichTextBox, which expects a point
    ''' structure rather than packed coordinates.
    ''' </summary>
    Public Structure POINTAPI
        Public X As Integer
        Public Y As Integer
    End Structure

	'The function retrieves parameters of a window’s scroll bar, including the minimum and maximum scrolling positions, the page size, and the position of the scroll box (thumb).
	Public Declare Function GetScrollInfo Lib "user32" (ByVal hWnd As IntPtr, ByVal n As Integer, ByRef lpScrollInfo As SCROLLINFO) As Integer
	'The function sets the parameters of a scroll bar.
	Public Declare Function SetScrollInfo Lib "user32" (ByVal hWnd As IntPtr, ByVal n As Integer, ByRef lpcScrollInfo As SCROLLINFO, ByVal bool As Boolean) As Integer

    ''' <summary>
    ''' Passing IntPtr.Zero releases the lock and lets the window redraw again.
    ''' </summary>
    Public Declare Function LockWindowUpdate Lib "user32" (ByVal hWndLock As IntPtr) As Boolean

#End Region

    ''' <summary>
    ''' Created lazily by SmallImageList and then reused for every later read.
    ''' </summary>
    Dim _SharedImages As SharedImageList

    Public Function GetImageIndexFromKey(imgLst As ImageList, key As String) As Integer
        Try
            ' IndexOfKey returns -1 for a missing key. The Catch also returns -1, for example when
            ' imgLst is Nothing, so callers only need to test for -1.
            Return CInt(imgLst.Images.IndexOfKey(key))
        Catch
            Return -1
        End Try
    End Function

    'Drag and Drop

    Public Function GetDragNode(data As IDataObject) As TreeNode
        ' TryCast returns Nothing when the dragged data is not a TreeNode, so callers must handle
        ' a Nothing result instead of catching an exception.
        Return TryCast(data.GetData(GetType(TreeNode)), TreeNode)
    End Function

    Public Sub CenterControl(oParent As Control, oControl As Control, Optional vCenter As Boolean = True, Optional hCenter As Boolean = True)
        'oParent is the control you want to center to.

        If hCenter Then
            ' The / operator yields a Double, and Convert.ToInt32 rounds half to even: a parent
            ' width of 301 and a control width of 100 give 100.5, so Left becomes 100.
            oControl.Left = Convert.ToInt32((oParent.Width - oControl.Width) / 2)
        End If
        If vCenter Then
            oControl.Top = Convert.ToInt32((oParent.Height - oControl.Height) / 2)
        End If
    End Sub

    ''' <summary>
    ''' Retrieves the higher parent recursively
    ''' </summary>
    Public Function GetParentRecursive(ByVal c As Control) As Control
        ' Walks up the Parent chain until it reaches a control with no parent. A control with no
        ' parent returns itself, and passing Nothing throws.
        If c.Parent Is Nothing Then
            Return c
        Else
            Return GetParentRecursive(c.Parent)
        End If
    End Function

    Public ReadOnly Property SmallImageList() As ImageList
        Get
            ' The shared image list is built on the first read only. Later reads return the same
            ' 16x16 list, so nodes from different trees share its keys.
            If _SharedImages Is Nothing Then
                _SharedImages = New SharedImageList()
            End If
            Return _SharedImages.ImageList_16x16
        End Get
    End Property

    Public Sub InitSkin()
        ' Any failure while applying the skin is ignored, and the application keeps its default
        ' appearance.
        Try
            DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Black"
            DevExpress.Skins.SkinManager.EnableFormSkins()
            DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()
        Catch ex As Exception
        End Try
    End Sub
#Region " TextBoxEtra Functions "

    ''' <summary>
    ''' pX and pY are screen coordinates, as drag events supply them, and are converted to client
    ''' coordinates here. selectionWidth is reset to 0, so a width above 0 on return means an
    ''' operand was found.
    ''' </summary>
    Private Function GetInsertIndex(ByVal textBox As TextBoxBase, ByVal pX As Integer, ByVal pY As Integer, ByVal bMultiline As Boolean, ByRef selectionWidth As Integer) As Integer
        selectionWidth = 0
        Dim p As Point = textBox.PointToClient(New Point(pX, pY))
        Dim x As Integer = p.X
        ' For single-line boxes the packed y is forced to 0 so that only the horizontal position
        ' decides the index.
        Dim y As Integer = Convert.ToInt32(IIf(bMultiline, p.Y, 0))
        ' Packs client coordinates into one lParam: x = 10 and y = 3 give (3 << 16) Or 10 =
        ' 196618.
        Dim xy As Integer = MAKELPARAM(x, y)

        Dim index As Integer
        If TypeOf textBox Is RichTextBox Then
            Dim cp As POINTAPI
            cp.X = p.X
            cp.Y = p.Y
            Dim ip As IntPtr = IntPtr.Zero

            ' The RichTextBox form of the message reads a point through a pointer, so the
            ' structure is copied into unmanaged memory and freed right after SendMessage returns.
            ip = Marshal.AllocCoTaskMem(Marshal.SizeOf(cp))
            Marshal.StructureToPtr(cp, ip, False)
            index = SendMessage(textBox.Handle, EM_CHARFROMPOS, IntPtr.Zero, ip).ToInt32()
            Marshal.FreeCoTaskMem(ip)
        Else
            index = SendMessage(textBox.Handle, EM_CHARFROMPOS, IntPtr.Zero, New IntPtr(xy)).ToInt32()
        End If

        ' A negative result is treated as failure and maps to index 0. Otherwise the low 16 bits
        ' are kept as the character index.
        If Succeeded(index) Then
            index = LOWORD(index)
        Else
            index = 0
        End If

        Dim newIndex As Integer = index
        ' If the index lies inside a delimited operand, it moves to the operand's opening marker
        ' and selectionWidth covers the whole operand.
        If InDummyOperand(textBox.Text, index, newIndex, selectionWidth) Then
            index = newIndex
        End If

        Return index
    End Function

    ''' <summary>
    ''' Single-line convenience overload: y is dropped from the packed coordinates.
    ''' </summary>
    Private Function GetInsertIndex(ByVal textBox As TextBoxBase, ByVal X As Integer, ByVal Y As Integer, ByRef selectionWidth As Integer) As Integer
        Return GetInsertIndex(textBox, X, Y, False, selectionWidth)
    End Function


    Private Function MAKELPARAM(ByVal low As Integer, ByVal high As Integer) As Integer
        ' The low word is masked to 16 bits so a negative x cannot spill into the high word.
        Return (high << 16) Or (low And &HFFFF)
    End Function

    Private Function Succeeded(ByVal hr As Integer) As Boolean
        Return (hr >= 0)
    End Function

    Private Function LOWORD(ByVal n As Integer) As Integer
        Return CInt(n And 65535)
    End Function

    <DllImport("user32", CharSet:=CharSet.Auto)> _
    Public Function SendMessage(ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
    End Function

    Public Const EM_CHARFROMPOS As Integer = &HD7
    Public Const EM_LINEINDEX As Integer = &HBB
    Public Const EM_POSFROMCHAR As Integer = &HD6

    ''' <summary>
    ''' Returns the editable inner text box for DevExpress MemoEdit controls. Any other control must
    ''' already be a TextBox, or the CType throws.
    ''' </summary>
    Public Function GetTextBox(ByVal txtEdit As Control) As TextBox
        If TypeOf txtEdit Is DevExpress.XtraEditors.MemoEdit Then
            Return GetTextBoxFromMemoEdit(CType(txtEdit, DevExpress.XtraEditors.MemoEdit))
        Else
            Return CType(txtEdit, TextBox)
        End If
    End Function

    Public Function GetTextBoxFromMemoEdit(ByVal txtEdit As DevExpress.XtraEditors.MemoEdit) As TextBox
        ' Depends on the child at position 3 of the MemoEdit being its TextBoxMaskBox. The CType
        ' throws if that child is of another type.
        Return CType(txtEdit.Controls.Item(3), DevExpress.XtraEditors.TextBoxMaskBox)
    End Function

    ''' <summary>
    ''' Operands are delimited by character 171 (opening) and character 187 (closing). For "a «x» b"
    ''' and index 3, the closing marker is found at 4, so endDummy is 5. Scanning back finds the
    ''' opening marker at 2, giving newIndex 2 and width 3.
    ''' </summary>
    Private Function InDummyOperand(ByVal text As String, ByVal index As Integer, ByRef newIndex As Integer, ByRef width As Integer) As Boolean
        'normalize:
        newIndex = index
        width = 0

        Dim startDummy As Integer = index
        Dim endDummy As Integer = index
        If text.Length > 1 Then
            ' The search starts at index itself. When index equals the text length, IndexOf finds
            ' nothing and the method returns False.
            Dim i As Integer = text.IndexOf(Convert.ToChar(187), index)
            If i <> -1 Then
                endDummy = i + 1
            End If
        End If

        If endDummy > index Then
            Dim startFounded As Boolean = False
            Dim i As Integer
            ' Walks left from index. Meeting a closing marker before the opening one means index
            ' lies after a finished operand, not inside one. The character at index itself may be
            ' a closing marker without stopping the scan.
            For i = index To 0 Step -1
                If text.Chars(i) = Convert.ToChar(171) Then
                    startDummy = i
                    startFounded = True
                    Exit For
                ElseIf i < index AndAlso text.Chars(i) = Convert.ToChar(187) Then
                    Exit For
                End If
            Next i

            If startFounded Then
                newIndex = startDummy
                width = endDummy - startDummy
                Return True
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Called repeatedly during drag-over. It shows a caret at the drop point (width 0) or
    ''' highlights the whole operand that a drop would replace.
    ''' </summary>
    Public Sub DragOverTextBox(ByVal editBox As TextBoxBase, ByVal X As Integer, ByVal Y As Integer, ByVal bMultiline As Boolean)
        If editBox Is Nothing Then
            Exit Sub
        End If

        Dim chWidth As Integer = 0

        Dim index As Integer = GetInsertIndex(editBox, X, Y, bMultiline, chWidth)

        editBox.Select(index, chWidth)
    End Sub

    Public Sub DragDropOnTextBox(ByVal editBox As TextBoxBase, ByVal draggingString As String, ByVal X As Integer, ByVal Y As Integer, ByVal bMultiline As Boolean)
        If editBox Is Nothing Then
            Exit Sub
        End If

        Dim content As String = editBox.Text
        ' An empty box simply takes the dragged string, and all of it is selected.
        If content.Length = 0 Then
            editBox.Text = draggingString
            editBox.Select(0, draggingString.Length)
            Exit Sub
        End If

        Dim selWidth As Integer = 0

        Dim index As Integer = GetInsertIndex(editBox, X, Y, bMultiline, selWidth)

        ' The operand under the drop point is removed first, so the dragged string replaces it.
        ' After removal the index may equal the new length, which the next branch handles as an
        ' append.
        If selWidth > 0 Then
            'there are something selected -> delete selected chars
            content = content.Substring(0, index) & content.Substring(index + selWidth)
        End If


        ' Spaces are added only where needed to separate the dropped text from its neighbours, and
        ' the selection covers just the dropped string. For content "ab", index 1 and dragged "X",
        ' the result is "a X b" with selection (2, 1).
        If index = 0 Then
            content = content.Insert(index, draggingString & " ")
            editBox.Text = content
            editBox.Select(index, draggingString.Length)
        ElseIf index = content.Length Then
            content = content & " " & draggingString
            editBox.Text = content
            editBox.Select(index + 1, draggingString.Length)
        Else 'index<>0 And index<>content.Length
            If content.Substring(index - 1, 1) <> " " AndAlso content.Substring(index, 1) <> " " Then
                content = content.Insert(index, " " & draggingString & " ")
                editBox.Text = content
                editBox.Select(index + 1, draggingString.Length)
            ElseIf content.Substring(index - 1, 1) = " " Then
                content = content.Insert(index, draggingString & " ")
                editBox.Text = content
                editBox.Select(index, draggingString.Length)
            ElseIf content.Substring(index, 1) = " " Then
                content = content.Insert(index, " " & draggingString)
                editBox.Text = content
                editBox.Select(index + 1, draggingString.Length)
            Else
                content = content.Insert(index, draggingString)
                editBox.Text = content
                editBox.Select(index, draggingString.Length)
            End If
        End If

        ' Keeps the inserted text visible after the Text assignment.
        editBox.ScrollToCaret()
    End Sub

#End Region

#Region " TreeView Helper Functions "

    ''' <summary>
    ''' An empty key adds an unnamed node. A key becomes the node's Name, so it can be found later
    ''' by key through the collection.
    ''' </summary>
    Public Function AddTreeNode(tvNodes As TreeNodeCollection, ByVal text As String, tag As Object, imagekey As String, selectedimagekey As String, Optional key As String = "") As TreeNode
        Dim newTreenode As TreeNode
        If String.IsNullOrEmpty(key) Then
            newTreenode = New TreeNode(text)
            tvNodes.Add(newTreenode)
        Else
            newTreenode = tvNodes.Add(key, text)
        End If
        newTreenode.ImageKey = imagekey
        newTreenode.SelectedImageKey = selectedimagekey
        newTreenode.Tag = tag
        Return newTreenode
    End Function

    ''' <summary>
    ''' Same as the collection overload, but adds under ndParent. bAddAttheTop inserts at position 0
    ''' instead of appending.
    ''' </summary>
    Public Function AddTreeNode(ndParent As TreeNode, ByVal text As String, tag As Object, imagekey As String, selectedimagekey As String, Optional key As String = "", Optional bAddAttheTop As Boolean = False) As TreeNode
        Dim newTreenode As TreeNode
        Dim tvNodes As TreeNodeCollection = ndParent.Nodes
        If String.IsNullOrEmpty(key) Then
            newTreenode = New TreeNode(text)
            If bAddAttheTop Then
                tvNodes.Insert(0, newTreenode)
            Else
                tvNodes.Add(newTreenode)
            End If
        Else
            If bAddAttheTop Then
                newTreenode = tvNodes.Insert(0, key, text)
            Else
                newTreenode = tvNodes.Add(key, text)
            End If
        End If
        newTreenode.ImageKey = imagekey
        newTreenode.SelectedImageKey = selectedimagekey
        newTreenode.Tag = tag
        Return newTreenode
    End Function

    ''' <summary>
    ''' The collection must belong to a TreeView, because newTreenode.TreeView is read for selection
    ''' and checkbox state. A node not yet in a tree makes it Nothing and throws. Checked is applied
    ''' only when the tree shows checkboxes.
    ''' </summary>
    Public Function AddTreeNode(tvNodes As TreeNodeCollection, ByVal text As String, tag As Object, imagekey As String, selectedimagekey As String, key As String, selected As Boolean, checked As Boolean) As TreeNode
        Dim newTreenode As TreeNode = AddTreeNode(tvNodes, text, tag, imagekey, selectedimagekey, key)
        newTreenode.SelectedImageKey = selectedimagekey
        If selected Then
            newTreenode.TreeView.SelectedNode = newTreenode
        End If
        If newTreenode.TreeView.CheckBoxes Then
            newTreenode.Checked = checked
        End If
        Return newTreenode
    End Function

    ''' <summary>
    ''' Applies the four-argument setup first, then optionally adds right-click focusing.
    ''' </summary>
    Public Sub SetupTreeList(ByVal tv As DevExpress.XtraTreeList.TreeList, imglist As ImageList, bEnableExpandCollapseOnKeyPress As Boolean, bEnableOpenCloseFolder As Boolean, bEnableSelectOnClick As Boolean)
        SetupTreeList(tv, imglist, bEnableExpandCollapseOnKeyPress, bEnableOpenCloseFolder)
        If bEnableSelectOnClick Then
            EnableTreeListSelectOnClick(tv)
        End If
    End Sub

    Public Sub SetupTreeList(ByVal tv As DevExpress.XtraTreeList.TreeList, imglist As ImageList, bEnableExpandCollapseOnKeyPress As Boolean, bEnableOpenCloseFolder As Boolean)
        ' A Nothing image list leaves the tree's existing SelectImageList unchanged.
        If imglist IsNot Nothing Then tv.SelectImageList = imglist
        If bEnableExpandCollapseOnKeyPress Then EnableTreeListExpandCollapseOnKeyPress(tv)
        If bEnableOpenCloseFolder Then EnableTreeListOpenCloseFolder(tv)
    End Sub

    ''' <summary>
    ''' Each flag attaches a handler. Calling this twice for the same tree attaches the handlers
    ''' twice, so they run twice per event.
    ''' </summary>
    Public Sub SetupTreeView(ByVal tv As TreeView, imglist As ImageList, bEnableOpenCloseFolder As Boolean, bEnableSelectOnClick As Boolean)
        If imglist IsNot Nothing Then tv.ImageList = imglist
        If bEnableOpenCloseFolder Then EnableTreeListOpenCloseFolder(tv)
        If bEnableSelectOnClick Then EnableTreeViewSelectOnClick(tv)
    End Sub

    Public Sub EnableTreeListExpandCollapseOnKeyPress(ByVal tv As DevExpress.XtraTreeList.TreeList)
        Try
            ' Each call adds another handler. No code here removes one, so the handler stays
            ' attached for the tree's lifetime.
            AddHandler tv.KeyDown, AddressOf TreeList_KeyDown
        Catch ex As Exception
        End Try
    End Sub

    Public Sub EnableTreeListSelectOnClick(ByVal tv As DevExpress.XtraTreeList.TreeList)
        Try
            AddHandler tv.MouseUp, AddressOf TreeList_MouseUp
        Catch ex As Exception
        End Try
    End Sub


    Public Sub EnableTreeViewSelectOnClick(ByVal tv As TreeView)
        Try
            AddHandler tv.MouseUp, AddressOf TreeView_MouseUp
        Catch ex As Exception
        End Try
    End Sub

    Public Sub EnableTreeListOpenCloseFolder(ByVal tv As DevExpress.XtraTreeList.TreeList)
        Try
            AddHandler tv.GetSelectImage, AddressOf TreeList_GetSelectImage
        Catch ex As Exception
        End Try
    End Sub

    Public Sub EnableTreeListOpenCloseFolder(ByVal tv As TreeView)
        Try
            AddHandler tv.AfterExpand, AddressOf TreeView_AfterCollapseOrExpand
            AddHandler tv.AfterCollapse, AddressOf TreeView_AfterCollapseOrExpand
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Right-click with no modifier keys, while the tree is in its regular state, focuses the node
    ''' under the cursor. This happens only when the hit is on a cell, so right-clicks on headers or
    ''' empty space change nothing.
    ''' </summary>
    Private Sub TreeList_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Try
            Dim tv As DevExpress.XtraTreeList.TreeList = TryCast(sender, DevExpress.XtraTreeList.TreeList)
            If e.Button = Windows.Forms.MouseButtons.Right AndAlso Control.ModifierKeys = Keys.None Then
                If tv.State = DevExpress.XtraTreeList.TreeListState.Regular Then
                    ' Uses the current mouse position instead of e, converted to client
                    ' coordinates for CalcHitInfo.
                    Dim p As Point = tv.PointToClient(Control.MousePosition)
                    Dim ht As DevExpress.XtraTreeList.TreeListHitInfo = tv.CalcHitInfo(p)
                    If ht.HitInfoType = DevExpress.XtraTreeList.HitInfoType.Cell Then tv.FocusedNode = ht.Node
                End If
            End If

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Right-clicking selects the node under the cursor. GetNodeAt returns Nothing over empty
    ''' space, which clears the selection.
    ''' </summary>
    Private Sub TreeView_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim tv As TreeView = TryCast(sender, TreeView)
        Try
            If (e.Button = Windows.Forms.MouseButtons.Right) Then
                ' Select the clicked node
                Dim p As Point = New Point(e.X, e.Y)
                Dim node As TreeNode = tv.GetNodeAt(p)
                If (Not tv.SelectedNode Is node) Then
                    tv.SelectedNode = node
                End If
            End If

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Ctrl+Left and Ctrl+Right move the focused column by visible index. Plain Left collapses the
    ''' focused node and plain Right expands it. Setting e.Handled stops the TreeList's own handling
    ''' of these keys.
    ''' </summary>
    Private Sub TreeList_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Dim tv As DevExpress.XtraTreeList.TreeList = TryCast(sender, DevExpress.XtraTreeList.TreeList)
        Try
            If tv.FocusedNode Is Nothing Then Exit Sub

            If e.Control Then
                ' Column navigation needs a focused column, because its VisibleIndex is the
                ' starting point.
                If tv.FocusedColumn Is Nothing Then Exit Sub

                Dim ic As Integer = tv.FocusedColumn.VisibleIndex
                If e.KeyCode = Keys.Left Then
                    If ic > 0 Then tv.FocusedColumn = tv.GetColumnByVisibleIndex(ic - 1)
                    e.Handled = True

                ElseIf e.KeyCode = Keys.Right Then
                    Dim nc As DevExpress.XtraTreeList.Columns.TreeListColumn = tv.GetColumnByVisibleIndex(ic + 1)
                    ' Past the last visible column nc is Nothing, so focus stays on the current
                    ' column while the key is still consumed.
                    If nc IsNot Nothing Then tv.FocusedColumn = nc
                    e.Handled = True
                End If

            Else
                If e.KeyCode = Keys.Left Then
                    tv.FocusedNode.Expanded = False
                    e.Handled = True
                ElseIf e.KeyCode = Keys.Right Then
                    tv.FocusedNode.Expanded = True
                    e.Handled = True
                End If
            End If

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Only nodes whose SelectedImageKey marks them as folders are touched. Their ImageKey follows
    ''' the expanded state, and all other nodes keep their icons.
    ''' </summary>
    Private Sub TreeView_AfterCollapseOrExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs)
        Try
            If e.Node.SelectedImageKey = ICO_CLOSEDFOLDER OrElse e.Node.SelectedImageKey = ICO_OPENFOLDER Then
                If e.Node.IsExpanded Then e.Node.ImageKey = ICO_OPENFOLDER Else e.Node.ImageKey = ICO_CLOSEDFOLDER
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Runs whenever the TreeList asks for a node image. Folder nodes, recognised by their
    ''' SelectImageIndex, show the open or closed index according to Expanded, and other nodes keep
    ''' the image they already have.
    ''' </summary>
    Private Sub TreeList_GetSelectImage(ByVal sender As Object, ByVal e As DevExpress.XtraTreeList.GetSelectImageEventArgs)
        If (e.Node.SelectImageIndex = ImgIdx_ClosedFolder OrElse e.Node.SelectImageIndex = ImgIdx_OpenFolder) Then
            If e.Node.Expanded Then
                e.NodeImageIndex = ImgIdx_OpenFolder
            Else
                e.NodeImageIndex = ImgIdx_ClosedFolder
            End If
        End If
    End Sub

#End Region

#Region " SyntaxBox Functions "

    ''' <summary>
    ''' The syntax definition is loaded only when flagLoadSyntaxFile is set and a name is given.
    ''' embeddedRes chooses between a manifest resource name and a file path. The expression text is
    ''' assigned in either case.
    ''' </summary>
    Public Sub LoadSyntaxBox(expr As String, ByVal synBox As Alsing.Windows.Forms.SyntaxBoxControl, syntaxFile As String, embeddedRes As Boolean, flagLoadSyntaxFile As Boolean)
        Dim doc As Alsing.SourceCode.SyntaxDocument = synBox.Document
        If (flagLoadSyntaxFile AndAlso Not String.IsNullOrEmpty(syntaxFile)) Then
            If embeddedRes Then
                Dim syntaxDef As Alsing.SourceCode.SyntaxDefinition = LoadSyntaxFile(syntaxFile)
                doc.Parser.Init(syntaxDef)
            Else
                doc.SyntaxFile = syntaxFile
            End If
        End If

        doc.Text = expr
        Try
            ' Failure to focus, for example while the control is not yet shown, is ignored.
            synBox.Focus()
        Catch ex As Exception
        End Try
    End Sub

    Private Function LoadSyntaxFile(syntaxResourceName As String) As Alsing.SourceCode.SyntaxDefinition
        Dim sr As IO.StreamReader = Nothing
        Dim s As IO.Stream = Nothing
        Try
            ' The name must match the manifest resource name exactly. A missing resource gives
            ' Nothing, which makes the StreamReader constructor throw.
            s = System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream(syntaxResourceName)
            sr = New IO.StreamReader(s)
            Dim xml As String = sr.ReadToEnd()
            Return (New Alsing.SourceCode.SyntaxDefinitionLoader()).LoadXML(xml)
        Finally
            ' The Finally block closes the reader and the stream even when reading or parsing
            ' fails. Each is checked for Nothing because either may not have been created.
            If (sr IsNot Nothing) Then
                sr.Close()
                sr.Dispose()
            End If
            If (s IsNot Nothing) Then
                s.Close()
                s.Dispose()
            End If
        End Try
    End Function
#End Region


End Module


''' <summary>
''' Simple container for column properties
''' </summary>
Public Class ExternalMetadataColumnCopy

    ''' <summary>
    ''' Backing fields for the column's properties. The property setters store values without
    ''' checking them.
    ''' </summary>
    Private m_Name As String
    Private m_DataType As DataType
    Private m_Length As Integer
    Private m_Precision As Integer
    Private m_Scale As Integer
    Private m_CodePage As Integer
    Private m_IsReadOnly As Boolean
    Private m_IsKey As Boolean
    ''' <summary>
    ''' No constructor sets this field, so IsIdentity is False until the property is assigned.
    ''' </summary>
    Private _IsIdentity As Boolean

    ''' <summary>
    ''' Full form: sets every property except IsIdentity.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal dataType As DataType, ByVal length As Integer, ByVal precision As Integer, ByVal scale As Integer, ByVal codePage As Integer, ByVal isReadOnly As Boolean, ByVal isKey As Boolean)
        Me.Name = name
        Me.DataType = dataType
        Me.Length = length
        Me.Precision = precision
        Me.Scale = scale
        Me.CodePage = codePage
        Me.IsReadOnly = isReadOnly
        Me.IsKey = isKey
    End Sub

    ''' <summary>
    ''' Short form: IsReadOnly and IsKey stay False, and IsIdentity also stays False.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal dataType As DataType, ByVal length As Integer, ByVal precision As Integer, ByVal scale As Integer, ByVal codePage As Integer)
        Me.Name = name
        Me.DataType = dataType
        Me.Length = length
        Me.Precision = precision
        Me.Scale = scale
        Me.CodePage = codePage
    End Sub

    Public Property Name() As String
        Get
            Return Me.m_Name
        End Get
        Set(ByVal value As String)
            Me.m_Name = value
            Return
        End Set
    End Property

    ''' <summary>
    ''' An SSIS wrapper DataType value. Length, Precision, Scale and CodePage are stored next to it
    ''' as given, whether or not that type uses them.
    ''' </summary>
    Public Property DataType() As DataType
        Get
            Return Me.m_DataType
        End Get
        Set(ByVal value As DataType)
            Me.m_DataType = value
            Return
        End Set
    End Property

    Public Property Length() As Integer
        Get
            Return Me.m_Length
        End Get
        Set(ByVal value As Integer)
            Me.m_Length = value
            Return
        End Set
    End Property

    Public Property Precision() As Integer
        Get
            Return Me.m_Precision
        End Get
        Set(ByVal value As Integer)
            Me.m_Precision = value
            Return
        End Set
    End Property

    Public Property Scale() As Integer
        Get
            Return Me.m_Scale
        End Get
        Set(ByVal value As Integer)
            Me.m_Scale = value
            Return
        End Set
    End Property

    Public Property CodePage() As Integer
        Get
            Return Me.m_CodePage
        End Get
        Set(ByVal value As Integer)
            Me.m_CodePage = value
            Return
        End Set
    End Property

    Public Property IsReadOnly() As Boolean
        Get
            Return Me.m_IsReadOnly
        End Get
        Set(ByVal value As Boolean)
            Me.m_IsReadOnly = value
            Return
        End Set
    End Property

    Public Property IsKey() As Boolean
        Get
            Return Me.m_IsKey
        End Get
        Set(ByVal value As Boolean)
            Me.m_IsKey = value
            Return
        End Set
    End Property

    Public Property IsIdentity() As Boolean
        Get
            Return Me._IsIdentity
        End Get
        Set(ByVal value As Boolean)
            Me._IsIdentity = value
            Return
        End Set
    End Property

End Class
