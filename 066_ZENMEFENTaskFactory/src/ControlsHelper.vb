' Shared Windows Forms and DevExpress helpers. They cover a 16x16 image list created on first use,
' skin setup, tree node creation, tree and treelist event wiring (right-click focus, arrow-key
' expand and collapse, folder icons), syntax box loading, and drag-and-drop of strings into text
' boxes that hold «…» tokens. DragOverTextBox and DragDropOnTextBox both call
' GetCharIndexFromPosition. It sends EM_CHARFROMPOS to the control, keeps the low word and widens
' the result to an enclosing «…» token through GetLineLength, so dragging over a token selects it
' and dropping replaces it. The treelist folder-icon handler reads ImgIdx_ClosedFolder and
' ImgIdx_OpenFolder, which callers set; the TreeView variant compares image keys instead.
Imports System.Math
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Columns
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Drawing
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports System.Management
Imports System.IO
Imports System.Reflection
Imports Alsing.Windows.Forms
Imports Alsing.SourceCode

Public Module ControlsHelper

#Region " Win32 API "
    ''' <summary>
    ''' Scroll-bar selectors and SIF mask bits for the scroll-info declarations below; SIF_ALL is 7
    ''' because it combines RANGE, PAGE and POS (1 + 2 + 4).
    ''' </summary>
    Private Const SB_HORZ As Integer = 0
    Private Const SB_VERT As Integer = 1
    Private Const SIF_RANGE As Integer = 1
    Private Const SIF_PAGE As Integer = 2
    Private Const SIF_POS As Integer = 4
    Private Const SIF_ALL As Integer = 7

    ''' <summary>
    ''' Field order and sizes match the Win32 SCROLLINFO layout; cbSize must hold the structure size
    ''' before GetScrollInfo or SetScrollInfo will accept it.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> Public Structure SCROLLINFO
        Dim cbSize As Integer
        Dim fMask As Integer
        Dim nMin As Integer
        Dim nMax As Integer
        Dim nPage As Integer
        Dim nPos As Integer
        Dim nTrackPos As Integer
    End Structure

    Public Declare Function GetScrollInfo Lib "user32" (ByVal hWnd As IntPtr, ByVal n As Int32, ByRef lpScrollInfo As SCROLLINFO) As Int32
    Public Declare Function SetScrollInfo Lib "user32" (ByVal hWnd As IntPtr, ByVal n As Int32, ByRef lpcScrollInfo As SCROLLINFO, ByVal bool As Boolean) As Int32
    ''' <summary>
    ''' Passing IntPtr.Zero releases a lock taken with a window handle.
    ''' </summary>
    Public Declare Function LockWindowUpdate Lib "user32" (ByVal hWndLock As IntPtr) As Boolean

    ''' <summary>
    ''' IntPtr parameters let one declaration carry either a packed coordinate value or a pointer to
    ''' unmanaged memory, as GetCharIndexFromPosition needs.
    ''' </summary>
    <DllImport("user32", EntryPoint:="SendMessage", CharSet:=CharSet.Auto)>
    Public Function SendMessage(ByVal hWnd As IntPtr, ByVal msg As Int32, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
    End Function

#End Region

#Region " Shared Images "

    ''' <summary>
    ''' Image keys that mark TreeView nodes as folders; OnTreeSelectImageTreeView swaps between them
    ''' on expand and collapse.
    ''' </summary>
    Public Const ICO_CLOSEDFOLDER As String = "closedfolder"
    Public Const ICO_OPENFOLDER As String = "openfolder"
    ''' <summary>
    ''' Folder image indexes for TreeList nodes; they stay 0 until a caller assigns them, and
    ''' OnTreeSelectImage compares node select indexes against them.
    ''' </summary>
    Public ImgIdx_ClosedFolder As Integer
    Public ImgIdx_OpenFolder As Integer
    Private sharedimg As SharedImageList
    ''' <summary>
    ''' The SharedImageList is created on the first read and kept in sharedimg, so later reads
    ''' return the 16x16 list from that same object.
    ''' </summary>
    Public ReadOnly Property SmallImageList() As ImageList
        Get
            If sharedimg Is Nothing Then
                sharedimg = New SharedImageList
            End If
            Return sharedimg.ImageList_16x16
        End Get
    End Property

#End Region

#Region " Skin "

    ''' <summary>
    ''' Sets the default DevExpress look and feel to the "Black" skin, enables skinned forms and
    ''' forces a change notification so open controls repaint; any exception is swallowed and the
    ''' application runs unskinned.
    ''' </summary>
    Public Sub InitSkin()
        Try
            DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Black"
            DevExpress.Skins.SkinManager.EnableFormSkins()
            DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()
        Catch ex As Exception

        End Try

    End Sub

#End Region


    ''' <summary>
    ''' IndexOfKey already yields -1 for an absent key; the Catch also maps a Nothing list to -1, so
    ''' callers test a single value.
    ''' </summary>
    Public Function GetImageIndexFromKey(ByVal imgLst As ImageList, ByVal key As String) As Integer

        Try
            Return imgLst.Images.IndexOfKey(key)
        Catch
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' Gives Nothing when the drag data holds no TreeNode, because TryCast turns a missing or
    ''' foreign object into Nothing.
    ''' </summary>
    Public Function GetDragNode(ByVal data As IDataObject) As TreeNode
        Return TryCast(data.GetData(GetType(TreeNode)), TreeNode)
    End Function

    ''' <summary>
    ''' Division with / produces a Double that is rounded back to Integer with banker's rounding:
    ''' parent width 201 and control width 50 give 75.5, which becomes Left = 76.
    ''' </summary>
    Public Sub CenterControl(ByVal oParent As Control, ByVal oControl As Control, Optional ByVal vCenter As Boolean = True, Optional ByVal hCenter As Boolean = True)
        If hCenter Then
            oControl.Left = (oParent.Width - oControl.Width) / 2
        End If
        If vCenter Then
            oControl.Top = (oParent.Height - oControl.Height) / 2
        End If
    End Sub

    ''' <summary>
    ''' Walks the Parent chain to the outermost control; a control without a parent is returned as
    ''' is.
    ''' </summary>
    Public Function GetParentRecursive(ByVal c As Control) As Control
        If c.Parent Is Nothing Then
            Return c
        Else
            Return GetParentRecursive(c.Parent)
        End If
    End Function

#Region " RichTextBox MouseOver Logic "


    Public Const EM_LINEINDEX As Int32 = &HBB
    Public Const EM_POSFROMCHAR As Int32 = &HD6
    Public Const EM_CHARFROMPOS As Int32 = &HD7

    ' Structure that holds access coordinates within a RichTextBox.
    <StructLayout(LayoutKind.Sequential)> Public Structure POINTAPI
        Public X As Int32
        Public Y As Int32
    End Structure

    ''' <summary>
    ''' Converts a screen point to client coordinates, asks the control for the nearest character
    ''' index and keeps its low word, with negative replies treated as 0. If that index lies inside
    ''' a «…» token, the token start is returned and charsLength is set to the token length.
    ''' Otherwise the raw index is returned with charsLength 0.
    ''' </summary>
    Private Function GetCharIndexFromPosition(ByVal editBox As TextBoxBase, ByVal x As Int32, ByVal y As Int32, ByVal isMultiline As Boolean, ByRef charsLength As Int32) As Int32
        charsLength = 0

        ' Get the coordinates of the specified location in the TextBox.
        Dim curPoint As Point = editBox.PointToClient(New Point(x, y))
        Dim xPos As Int32 = curPoint.X
        ' For single-line boxes Y is forced to 0, so the pointer's vertical offset never moves the
        ' hit off the only line.
        Dim yPos As Int32 = CType(IIf(isMultiline, curPoint.Y, 0), Int32)

        ' Make a 32-bit number out of the two numbers above. In the
        ' example it is assumed the first 16 bits are the X-coordinate a
        ' the bits 17-32 are the Y-coordinate.
        Dim wParam As Int32 = MAKELONG(xPos, yPos)

        Dim retVal As Int32 = 0


        ' A RichTextBox takes the coordinates through a pointer; a plain edit control takes them
        ' packed into lParam.
        If TypeOf editBox Is RichTextBox Then
            Dim objPoint As POINTAPI = New POINTAPI
            objPoint.X = curPoint.X
            objPoint.Y = curPoint.Y
            Dim hwndPoint As IntPtr = New IntPtr(0)

            ' Obtain a pointer to the structure, which receives the result and is 
            ' used to specify the coordinates to be used in searching the character 
            ' location.
            hwndPoint = Marshal.AllocCoTaskMem(Marshal.SizeOf(objPoint))

            ' False is passed because the block is freshly allocated and holds no earlier
            ' structure whose contents would need releasing.
            Marshal.StructureToPtr(objPoint, hwndPoint, False)

            ' To specify the TextBox's where the new method should work, pass
            ' a handle to the TextBox in the first parameter.
            retVal = SendMessage(editBox.Handle, EM_CHARFROMPOS, IntPtr.Zero, hwndPoint).ToInt32


            Marshal.FreeCoTaskMem(hwndPoint)
        Else
            ' The plain edit path sends the packed coordinates as lParam with wParam zero.
            retVal = SendMessage(editBox.Handle, EM_CHARFROMPOS, IntPtr.Zero, New IntPtr(wParam)).ToInt32

        End If

        ' If the return is valid (within the .Largest index), set the output
        ' parameter to the index.
        If (ISVALID(retVal)) Then
            ' The return value identifies the closest character. The loword
            ' contains the character index.
            retVal = LOWORD(retVal)
        Else
            ' If wLocation is not within the client area of the RichTextBox,
            ' set the return value to the index of the nearest character.
            retVal = 0
        End If

        ' Receives the token start from GetLineLength and is used only when that call succeeds.
        Dim wLength As Int32 = retVal

        ' Example: for "a «Name» b" and index 9 (the 'b') no » follows, so GetLineLength fails; 9
        ' is returned and charsLength stays 0, and the caller only places the caret.
        If GetLineLength(editBox.Text, retVal, wLength, charsLength) Then
            retVal = wLength
        End If

        Return retVal

    End Function

    ''' <summary>
    ''' Single-line overload; passing False means the Y coordinate is ignored.
    ''' </summary>
    Private Function GetCharIndexFromPosition(ByVal editBox As TextBoxBase, ByVal x As Int32, ByVal y As Int32, ByRef charsLength As Int32) As Int32
        Return GetCharIndexFromPosition(editBox, x, y, False, charsLength)
    End Function

    ''' <summary>
    ''' VB applies &lt;&lt; before And and And before Or, so this evaluates as (wHigh &lt;&lt; 16)
    ''' Or (wLow And &amp;HFFFF).
    ''' </summary>
    Private Function MAKELONG(ByVal wLow As Int32, ByVal wHigh As Int32) As Int32
        Return wHigh << 16 Or wLow And &HFFFF
    End Function

    ''' <summary>
    ''' A negative EM_CHARFROMPOS reply counts as no hit, and the caller falls back to index 0.
    ''' </summary>
    Private Function ISVALID(ByVal l As Int32) As Boolean
        Return l >= 0
    End Function

    ''' <summary>
    ''' A plain edit control packs the character index in the low word and the line number in the
    ''' high word, so masking with &amp;HFFFF leaves just the character index.
    ''' </summary>
    Private Function LOWORD(ByVal dw As Int32) As Int32
        Return dw And &HFFFF
    End Function

    ''' <summary>
    ''' A MemoEdit is unwrapped to its inner text box; any other control is cast directly, so a
    ''' control that is neither type makes CType throw.
    ''' </summary>
    Public Function GetTextBox(ByVal txtEdit As Control) As System.Windows.Forms.TextBox
        If TypeOf txtEdit Is MemoEdit Then
            Return GetTextBoxFromMemoEdit(CType(txtEdit, MemoEdit))
        Else
            Return CType(txtEdit, System.Windows.Forms.TextBox)
        End If
    End Function

    ''' <summary>
    ''' The inner editor is taken by position, as the fourth entry of the MemoEdit's Controls
    ''' collection, and cast to TextBoxMaskBox.
    ''' </summary>
    Public Function GetTextBoxFromMemoEdit(ByVal txtEdit As MemoEdit) As System.Windows.Forms.TextBox
        Return CType(txtEdit.Controls(3), TextBoxMaskBox)
    End Function

    ''' <summary>
    ''' Finds the span from the nearest « at or before iCharIndex to the first » at or after it. For
    ''' "a «Name» b" and index 4 this gives iFrom = 2 and iLength = 6. Returns False with iLength =
    ''' 0 when either bracket is missing, or when a » closes a token before iCharIndex (plain text
    ''' between two tokens).
    ''' </summary>
    Private Function GetLineLength(ByVal sString As String, ByVal iCharIndex As Int32, ByRef iFrom As Int32, ByRef iLength As Int32) As Boolean
        iFrom = iCharIndex
        iLength = 0
        Dim iSpace As Int32 = iCharIndex
        Dim iEndOfWord As Int32 = iCharIndex

        ' Strings of length 0 or 1 skip the search, which leaves iEndOfWord equal to iCharIndex,
        ' so the method returns False.
        If sString.Length > 1 Then
            Dim iEndPos As Int32 = sString.IndexOf("»"c, iCharIndex)
            If iEndPos <> -1 Then
                ' iEndOfWord points one past the closing bracket, so the computed length includes
                ' the ».
                iEndOfWord = iEndPos + 1
            End If

        End If

        ' If characters of a the word at the cursor position are found
        If iEndOfWord > iCharIndex Then
            Dim bStartFound As Boolean = False
            ' The backward scan starts at the index itself, so a cursor sitting on a « counts as
            ' that token's start.
            For l As Int32 = iCharIndex To 0 Step -1
                If sString.Chars(l) = "«"c Then
                    iSpace = l
                    bStartFound = True
                    Exit For
                End If
                ' A » at the cursor position does not stop the scan, so a cursor on a closing
                ' bracket still finds its opening «. Example: for "«A» x «B»" at index 4 the scan
                ' reaches the » at 2 before any «, so the result is False.
                If l < iCharIndex AndAlso sString.Chars(l) = "»"c Then
                    Exit For
                End If

            Next

            ' Make sure word is bounded between «»
            If bStartFound Then

                iFrom = iSpace
                iLength = iEndOfWord - iSpace
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' X and Y are screen coordinates. The token under the pointer is selected, or, away from a
    ''' token, a zero-length selection places the caret at the nearest character; DragDropOnTextBox
    ''' later replaces the same span.
    ''' </summary>
    Public Sub DragOverTextBox(ByVal editBox As TextBoxBase, ByVal X As Integer, ByVal Y As Integer, ByVal bMultiline As Boolean)
        If editBox IsNot Nothing Then

            Dim iLen As Int32 = 0
            Dim intMatch As Int32 = GetCharIndexFromPosition(editBox, X, Y, bMultiline, iLen)

            '   Selection ends at closest character index.
            editBox.[Select](intMatch, iLen)
        End If
    End Sub

    ''' <summary>
    ''' Inserts the dragged string at the drop point, replacing any «…» token under the pointer.
    ''' Spaces are added where needed so the string does not touch neighbouring text, and only the
    ''' dragged string itself ends up selected, not the padding.
    ''' </summary>
    Public Sub DragDropOnTextBox(ByVal editBox As TextBoxBase, ByVal draggingString As String, ByVal X As Integer, ByVal Y As Integer, ByVal bMultiline As Boolean)
        If editBox IsNot Nothing Then

            Dim curString As String = editBox.Text
            'If text box is empty then set first char position and insert.
            If curString.Length = 0 Then

                ' In an empty box the string becomes the whole text with no padding.
                editBox.Text = draggingString
                editBox.Select(0, draggingString.Length)
                Return

            End If


            '   Get the character index for the drop location, which the 
            '   new function helped to find.
            Dim iCharsLen As Int32 = 0
            Dim intMatch As Int32 = GetCharIndexFromPosition(editBox, X, Y, bMultiline, iCharsLen)

            '   Remove any currently selected characters.
            If iCharsLen > 0 Then
                ' The token span is cut out, so intMatch now marks where the token started.
                ' Example: dropping "«X»" on Name in "a «Name» b" gives intMatch 2 and length 6,
                ' leaving "a  b"; the space branch below then inserts "«X» " at 2 and selects
                ' positions 2 to 4.
                curString = curString.Substring(0, intMatch) + curString.Substring(intMatch + iCharsLen)
            End If

            '   If current mouse location (drop point) is at closest to 
            '   the beginning of the text box, add the string tries to 
            '   drop at the very beginning and select it.
            If intMatch = 0 Then

                '   Append a space after the string (to improve readability).
                curString = curString.Insert(intMatch, draggingString + " ")
                ' The selection starts at 0 and covers only the dragged text, leaving the appended
                ' space unselected.
                editBox.Text = curString
                editBox.[Select](intMatch, draggingString.Length)
                editBox.ScrollToCaret()

            Else
                ' After the cut, intMatch equals the length when the drop falls at the end of the
                ' text; the leading space is why the selection starts at intMatch + 1.
                If intMatch = curString.Length Then

                    '   Insert a space before the string.
                    curString = curString + " " + draggingString
                    editBox.Text = curString
                    editBox.[Select](intMatch + 1, draggingString.Length)
                    editBox.ScrollToCaret()

                Else

                    '   Insert the dragged string at any 
                    '   in-between location (including the end of the text 
                    '   string) and select it.

                    '   Top the dragged string with a space before if the source text box is not empty.
                    If Not curString.Substring((intMatch - 1), 1) = " " AndAlso
                       Not curString.Substring(intMatch, 1) = " " Then

                        ' Neither neighbour is a space, so the string is padded on both sides;
                        ' intMatch - 1 is a valid index here because intMatch is above 0 and below
                        ' the length.
                        curString = curString.Insert(intMatch, " " + draggingString + " ")
                        editBox.Text = curString
                        editBox.[Select](intMatch + 1, draggingString.Length)
                        editBox.ScrollToCaret()

                    ElseIf curString.Substring((intMatch - 1), 1) = " " Then


                        '   Append a space after the string (to improve readability).
                        curString = curString.Insert(intMatch, draggingString + " ")
                        ' The preceding character is already a space, so padding goes only after
                        ' the string and the selection starts at intMatch.
                        editBox.Text = curString
                        editBox.[Select](intMatch, draggingString.Length)
                        editBox.ScrollToCaret()

                    ElseIf curString.Substring(intMatch, 1) = " " Then


                        '   Insert a space before the string.
                        curString = curString.Insert(intMatch, " " + draggingString)
                        ' The following character is a space, so padding goes only before the
                        ' string and the selection starts one later.
                        editBox.Text = curString
                        editBox.[Select](intMatch + 1, draggingString.Length)
                        editBox.ScrollToCaret()

                    Else

                        '   Insert the new string.
                        curString = curString.Insert(intMatch, draggingString)
                        ' Reached only when both neighbours are spaces; the string is inserted
                        ' without padding.
                        editBox.Text = curString
                        editBox.[Select](intMatch, draggingString.Length)
                        editBox.ScrollToCaret()

                    End If
                End If
            End If
        End If
    End Sub

#End Region



    ''' <summary>
    ''' With an empty key the node is unnamed; otherwise Add(key, text) sets the node's Name to key,
    ''' so it can be found by key in the collection. Image keys and Tag are applied in both cases.
    ''' </summary>
    Public Function AddTreeNode(ByVal tvNodes As TreeNodeCollection, ByVal text As String, ByVal tag As Object, ByVal imagekey As String, ByVal selectedimagekey As String, Optional ByVal key As String = "") As TreeNode
        Dim tn As TreeNode
        If String.IsNullOrEmpty(key) Then
            tn = New TreeNode(text)
            ' The index returned by Add is not needed; tn already refers to the node.
            Dim i As Int32 = tvNodes.Add(tn)
        Else
            tn = tvNodes.Add(key, text)
        End If

        tn.ImageKey = imagekey
        tn.SelectedImageKey = selectedimagekey
        tn.Tag = tag

        Return tn

    End Function

    ''' <summary>
    ''' Same as the collection overload, but adds under ndParent; bAddAttheTop inserts at position 0
    ''' instead of appending.
    ''' </summary>
    Public Function AddTreeNode(ByVal ndParent As TreeNode, ByVal text As String, ByVal tag As Object, ByVal imagekey As String,
                                ByVal selectedimagekey As String, Optional ByVal key As String = "", Optional ByVal bAddAttheTop As Boolean = False) As TreeNode
        Dim tn As TreeNode
        Dim tvNodes As TreeNodeCollection = ndParent.Nodes

        If String.IsNullOrEmpty(key) Then
            tn = New TreeNode(text)
            If bAddAttheTop Then
                tvNodes.Insert(0, tn)
            Else
                Dim i As Int32 = tvNodes.Add(tn)
            End If
        Else
            If bAddAttheTop Then
                tn = tvNodes.Insert(0, key, text)
            Else
                tn = tvNodes.Add(key, text)
            End If

        End If

        tn.ImageKey = imagekey
        tn.SelectedImageKey = selectedimagekey
        tn.Tag = tag

        Return tn

    End Function


    ''' <summary>
    ''' The collection must already belong to a TreeView, because tn.TreeView is read to select the
    ''' node and to check CheckBoxes; the check state is applied only when check boxes are shown.
    ''' </summary>
    Public Function AddTreeNode(ByVal tvNodes As TreeNodeCollection, ByVal text As String, ByVal tag As Object, ByVal imagekey As String, ByVal selectedimagekey As String, ByVal key As String, ByVal selected As Boolean, ByVal [checked] As Boolean) As TreeNode
        Dim tn As TreeNode = AddTreeNode(tvNodes, text, tag, imagekey, selectedimagekey, key)

        tn.SelectedImageKey = selectedimagekey

        If selected Then
            tn.TreeView.SelectedNode = tn
        End If
        If tn.TreeView.CheckBoxes Then
            tn.Checked = [checked]
        End If

        Return tn
    End Function


#Region " Treelist Setup "

    ''' <summary>
    ''' Setup Treelist
    ''' </summary>
    Public Sub SetupTreeList(tv As DevExpress.XtraTreeList.TreeList, ByVal imglist As System.Windows.Forms.ImageList, bEnableExpandCollapseOnKeyPress As Boolean, bEnableOpenCloseFolder As Boolean, bEnableSelectOnClick As Boolean)
        ' Runs the four-argument setup, then optionally makes a right click focus the clicked
        ' cell's node.
        SetupTreeList(tv, imglist, bEnableExpandCollapseOnKeyPress, bEnableOpenCloseFolder)
        If bEnableSelectOnClick Then
            EnableTreeListSelectOnClick(tv)
        End If
    End Sub

    ''' <summary>
    ''' SelectImageList is replaced only when a list is given, so passing Nothing keeps the tree's
    ''' current list.
    ''' </summary>
    Public Sub SetupTreeList(tv As DevExpress.XtraTreeList.TreeList, ByVal imglist As System.Windows.Forms.ImageList, bEnableExpandCollapseOnKeyPress As Boolean, bEnableOpenCloseFolder As Boolean)
        If imglist IsNot Nothing Then
            tv.SelectImageList = imglist
        End If

        If bEnableExpandCollapseOnKeyPress Then
            EnableTreeListExpandCollapseOnKeyPress(tv)
        End If

        If bEnableOpenCloseFolder Then
            EnableTreeListOpenCloseFolder(tv)
        End If
    End Sub


    ''' <summary>
    ''' TreeView counterpart: folder icons are swapped through the expand and collapse events, and a
    ''' right click selects the node under the pointer.
    ''' </summary>
    Public Sub SetupTreeView(tv As TreeView, ByVal imglist As System.Windows.Forms.ImageList, bEnableOpenCloseFolder As Boolean, bEnableSelectOnClick As Boolean)
        If imglist IsNot Nothing Then
            tv.ImageList = imglist
        End If


        If bEnableOpenCloseFolder Then
            EnableTreeListOpenCloseFolder(tv)
        End If

        If bEnableSelectOnClick Then
            EnableTreeViewSelectOnClick(tv)
        End If
    End Sub


#Region " Treelist Select On Click (iE Right Click to Left Click) "
    ''' <summary>
    ''' Each call adds another subscription, so repeated calls on one control make OnKeyDown run
    ''' once per call; the same holds for the other Enable methods.
    ''' </summary>
    Public Sub EnableTreeListExpandCollapseOnKeyPress(ByVal tv As TreeList)
        Try
            AddHandler tv.KeyDown, AddressOf OnKeyDown
        Catch ex As System.Exception
        End Try
    End Sub

    Public Sub EnableTreeListSelectOnClick(ByVal tv As DevExpress.XtraTreeList.TreeList)
        Try
            AddHandler tv.MouseUp, AddressOf OnTreeListMouseUp
        Catch ex As System.Exception
        End Try
    End Sub

    Public Sub EnableTreeViewSelectOnClick(ByVal tv As TreeView)
        Try
            AddHandler tv.MouseUp, AddressOf OnTreeViewMouseUp
        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region " Treelist Open/Collapse Folder Icons "
    ''' <summary>
    ''' GetSelectImage lets OnTreeSelectImage choose each node's image index when the node is drawn.
    ''' </summary>
    Public Sub EnableTreeListOpenCloseFolder(ByVal tv As DevExpress.XtraTreeList.TreeList)
        Try
            AddHandler tv.GetSelectImage, AddressOf OnTreeSelectImage
        Catch ex As System.Exception
        End Try
    End Sub

    ''' <summary>
    ''' TreeView overload: ImageKey is updated after each expand and collapse instead of at draw
    ''' time.
    ''' </summary>
    Public Sub EnableTreeListOpenCloseFolder(ByVal tv As TreeView)
        Try
            AddHandler tv.AfterExpand, AddressOf OnTreeSelectImageTreeView
            AddHandler tv.AfterCollapse, AddressOf OnTreeSelectImageTreeView
        Catch ex As System.Exception
        End Try
    End Sub

#End Region

#Region " Treelist Events "
    ''' <summary>
    ''' A right click with no modifier keys focuses the node of the cell under the pointer, as a
    ''' left click would. The position comes from Control.MousePosition converted to client
    ''' coordinates, not from e.
    ''' </summary>
    Private Sub OnTreeListMouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Try
            Dim tl As TreeList = TryCast(sender, TreeList)
            If e.Button = Windows.Forms.MouseButtons.Right AndAlso Control.ModifierKeys = Keys.None Then
                ' Focus changes only while State is Regular.
                If tl.State = TreeListState.Regular Then
                    Dim pt As Point = tl.PointToClient(Control.MousePosition)
                    Dim hi As DevExpress.XtraTreeList.TreeListHitInfo = tl.CalcHitInfo(pt)


                    ' Hits on anything but a cell, such as headers or empty space, leave the
                    ' focused node unchanged.
                    If hi.HitInfoType = DevExpress.XtraTreeList.HitInfoType.Cell Then
                        tl.FocusedNode = hi.Node
                    End If
                End If
            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' A right click selects the node under the pointer; on empty space GetNodeAt returns Nothing,
    ''' so the selection is cleared.
    ''' </summary>
    Private Sub OnTreeViewMouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim tv As TreeView = TryCast(sender, TreeView)
        Try
            If e.Button = Windows.Forms.MouseButtons.Right Then
                Dim pt As New Point(e.X, e.Y)
                Dim hi As TreeNode = tv.GetNodeAt(pt)
                If tv.SelectedNode IsNot hi Then
                    tv.SelectedNode = hi
                End If
            End If
        Catch ex As System.Exception
            MessageHandler.ShowErrorMessage(ex, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Ctrl+Left and Ctrl+Right move the focused column by visible index; Left and Right alone
    ''' collapse or expand the focused node. Both set Handled so the tree list's own arrow handling
    ''' does not also run.
    ''' </summary>
    Private Sub OnKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Try
            Dim tl As TreeList = TryCast(sender, TreeList)

            If tl.FocusedNode Is Nothing Then
                Return
            End If

            If (e.Control) Then
                If tl.FocusedColumn Is Nothing Then
                    Return
                End If
                ' Get the column index.
                Dim index As Integer = tl.FocusedColumn.VisibleIndex
                If (e.KeyCode = Keys.Left) Then
                    If (index > 0) Then
                        ' At the first visible column the focus stays put, but the key is still
                        ' marked handled.
                        tl.FocusedColumn = tl.GetColumnByVisibleIndex(index - 1)
                    End If
                    e.Handled = True
                ElseIf (e.KeyCode = Keys.Right) Then
                    ' Past the last visible column GetColumnByVisibleIndex yields Nothing, so the
                    ' focus stays on the current column.
                    Dim column As TreeListColumn = tl.GetColumnByVisibleIndex(index + 1)
                    If column IsNot Nothing Then
                        tl.FocusedColumn = column
                    End If
                    ' Prevent the default handling.
                    e.Handled = True
                End If
            Else
                If (e.KeyCode = Keys.Left) Then
                    tl.FocusedNode.Expanded = False
                    ' Prevent the default handling.
                    e.Handled = True
                ElseIf (e.KeyCode = Keys.Right) Then
                    tl.FocusedNode.Expanded = True
                    ' Prevent the default handling.
                    e.Handled = True
                End If
            End If
        Catch ex As System.Exception
            MessageHandler.ShowErrorMessage(ex, "Error", Nothing, False)
        End Try
    End Sub
    ''' <summary>
    ''' Only nodes whose SelectedImageKey is one of the two folder keys are touched. For example, a
    ''' node with SelectedImageKey "closedfolder" that is expanded gets ImageKey "openfolder", while
    ''' its selected image stays as set.
    ''' </summary>
    Private Sub OnTreeSelectImageTreeView(ByVal sender As Object, ByVal e As TreeViewEventArgs)
        Try
            Select Case e.Node.SelectedImageKey
                Case ICO_CLOSEDFOLDER, ICO_OPENFOLDER
                    If e.Node.IsExpanded Then
                        e.Node.ImageKey = ICO_OPENFOLDER
                    Else
                        e.Node.ImageKey = ICO_CLOSEDFOLDER
                    End If
            End Select
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Nodes whose select image index equals either folder index are drawn with the open or closed
    ''' index according to Expanded; all other nodes keep their normal image.
    ''' </summary>
    Private Sub OnTreeSelectImage(ByVal sender As Object, ByVal e As GetSelectImageEventArgs)
        If e.Node.SelectImageIndex = ImgIdx_ClosedFolder OrElse e.Node.SelectImageIndex = ImgIdx_OpenFolder Then
            If e.Node.Expanded Then
                e.NodeImageIndex = ImgIdx_OpenFolder
            Else
                e.NodeImageIndex = ImgIdx_ClosedFolder
            End If
        End If
    End Sub

#End Region

#End Region

#Region " Syntax Box Setup "

    ''' <summary>
    ''' When flagLoadSyntaxFile is set and a name is given, the syntax definition is loaded either
    ''' from an embedded resource parsed as XML or from a file path. The text is assigned after
    ''' that, and a failure to focus the box is ignored.
    ''' </summary>
    Public Sub LoadSyntaxBox(ByVal expr As String, ByVal synBox As SyntaxBoxControl, ByVal syntaxFile As String, ByVal embeddedRes As Boolean, ByVal flagLoadSyntaxFile As Boolean)

        Dim synDocument As SyntaxDocument = synBox.Document

        If (flagLoadSyntaxFile) Then
            If Not String.IsNullOrEmpty(syntaxFile) Then
                If embeddedRes Then
                    Dim synDefinition As SyntaxDefinition = GetDefinitionFromEmbeddedFile(syntaxFile)
                    synDocument.Parser.Init(synDefinition)
                Else
                    synDocument.SyntaxFile = syntaxFile
                End If
            End If
        End If

        synDocument.Text = expr
        Try
            synBox.Focus()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' embeddedFilename must be the full manifest resource name; when no such resource exists
    ''' GetManifestResourceStream returns Nothing and the StreamReader constructor throws. The
    ''' Finally block closes the reader and the stream on both success and failure.
    ''' </summary>
    Private Function GetDefinitionFromEmbeddedFile(ByVal embeddedFilename As String) As SyntaxDefinition
        Dim sr As StreamReader = Nothing
        Dim st As Stream = Nothing

        Try
            st = Assembly.GetExecutingAssembly().GetManifestResourceStream(embeddedFilename)
            sr = New StreamReader(st)

            Dim xmlstring As String = sr.ReadToEnd()
            Dim defLoader As New SyntaxDefinitionLoader
            Return defLoader.LoadXML(xmlstring)


        Finally
            If sr IsNot Nothing Then
                sr.Close()
                sr.Dispose()
            End If

            If st IsNot Nothing Then
                st.Close()
                st.Dispose()
            End If
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Draws the check box of a grid column header (the select-all box) at the given bounds.
    ''' </summary>
    Public Sub DrawCheckBox(ByVal g As System.Drawing.Graphics, ByVal edit As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit, ByVal r As System.Drawing.Rectangle, ByVal checked As Boolean)
        ' checked maps to ButtonState.Checked and anything else to Normal; ControlPaint draws a
        ' standard Windows check box filling r.
        Dim state As System.Windows.Forms.ButtonState = If(checked, System.Windows.Forms.ButtonState.Checked, System.Windows.Forms.ButtonState.Normal)
        System.Windows.Forms.ControlPaint.DrawCheckBox(g, r, state)
    End Sub

End Module
