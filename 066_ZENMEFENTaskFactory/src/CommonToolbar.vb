''' <summary>
''' Wraps a ToolStrip named ToolStrip1 as a reusable toolbar of editing commands. Each click on an
''' item first raises the general OnItemClicked event, then, if the item is one of the fixed
''' buttons, the matching specific event. The Button* and ToolStripSep* properties hand the
''' underlying items to the host so it can adjust them directly. The Show* properties switch single
''' buttons on and off through their Visible flag. AddButtonToToolbar, HideAllButtons and
''' ShowAllButtons work on the whole item collection, so they also reach separators and buttons
''' added at run time.
''' </summary>
Public Class CommonToolbar

    Public Event OnNewClick(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event OnEditClick(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event OnDeleteClick(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event OnCopyClick(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event OnCutClick(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event OnPasteClick(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event OnUndoClick(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event OnRedoClick(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event OnFontPlusClick(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event OnFontMinusClick(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event OnMoveUpClick(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event OnMoveDownClick(ByVal sender As Object, ByVal e As System.EventArgs)
    ''' <summary>
    ''' Raised for every click, including buttons added through AddButtonToToolbar; its sender is
    ''' the ToolStrip's own sender, not the clicked item.
    ''' </summary>
    Public Event OnItemClicked(ByVal sender As Object, ByVal e As ToolStripItemClickedEventArgs)

    ''' <summary>
    ''' Events are raised synchronously, so an exception thrown by any subscriber ends up in the
    ''' Catch and is shown as a message instead of propagating. If an OnItemClicked handler throws,
    ''' the specific event for that click is never raised.
    ''' </summary>
    Private Sub ToolStrip1_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles ToolStrip1.ItemClicked
        Try
            RaiseEvent OnItemClicked(sender, e)

            ' Buttons are matched by reference, so renaming or replacing a designer item breaks
            ' its mapping. An item that matches no branch, such as a run-time button, gets only
            ' OnItemClicked.
            If e.ClickedItem Is Me.cmAdd Then
                ' Specific events pass the clicked item as sender, so a handler can cast it to
                ' ToolStripItem and still read the original arguments from e.
                RaiseEvent OnNewClick(e.ClickedItem, e)
            ElseIf e.ClickedItem Is Me.cmdDel Then
                RaiseEvent OnDeleteClick(e.ClickedItem, e)
            ElseIf e.ClickedItem Is Me.cmdEdit Then
                RaiseEvent OnEditClick(e.ClickedItem, e)
            ElseIf e.ClickedItem Is Me.cmdDuplicate Then
                ' The duplicate button is surfaced as the copy command; ButtonCopy and ShowCopy
                ' refer to this same item.
                RaiseEvent OnCopyClick(e.ClickedItem, e)
            ElseIf e.ClickedItem Is Me.cmdFontPlus Then
                RaiseEvent OnFontPlusClick(e.ClickedItem, e)
            ElseIf e.ClickedItem Is Me.cmdFontMinus Then
                RaiseEvent OnFontMinusClick(e.ClickedItem, e)
            ElseIf e.ClickedItem Is Me.cmdRowDown Then
                RaiseEvent OnMoveDownClick(e.ClickedItem, e)
            ElseIf e.ClickedItem Is Me.cmdRowUp Then
                RaiseEvent OnMoveUpClick(e.ClickedItem, e)
            ElseIf e.ClickedItem Is Me.cmdUndo Then
                RaiseEvent OnUndoClick(e.ClickedItem, e)
            ElseIf e.ClickedItem Is Me.cmdRedo Then
                RaiseEvent OnRedoClick(e.ClickedItem, e)
            ElseIf e.ClickedItem Is Me.cmdCut Then
                RaiseEvent OnCutClick(e.ClickedItem, e)
            ElseIf e.ClickedItem Is Me.cmdPaste Then
                RaiseEvent OnPasteClick(e.ClickedItem, e)
            End If

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex, "Error", Nothing, False)
        End Try



    End Sub

    ''' <summary>
    ''' Returns the designer-created item itself, so changes such as Enabled or Text made by the
    ''' host take effect on the toolbar at once.
    ''' </summary>
    Public ReadOnly Property ButtonNew() As ToolStripButton
        Get
            Return Me.cmAdd
        End Get

    End Property

    Public ReadOnly Property ButtonEdit() As ToolStripButton
        Get
            Return Me.cmdEdit
        End Get
    End Property

    Public ReadOnly Property ButtonCut() As ToolStripButton
        Get
            Return Me.cmdCut
        End Get
    End Property

    Public ReadOnly Property ButtonPaste() As ToolStripButton
        Get
            Return Me.cmdPaste
        End Get
    End Property

    Public ReadOnly Property ButtonUndo() As ToolStripButton
        Get
            Return Me.cmdUndo
        End Get
    End Property

    Public ReadOnly Property ButtonRedo() As ToolStripButton
        Get
            Return Me.cmdRedo
        End Get
    End Property
    Public ReadOnly Property ButtonDelete() As ToolStripButton
        Get
            Return Me.cmdDel
        End Get
    End Property

    Public ReadOnly Property ButtonCopy() As ToolStripButton
        Get
            Return Me.cmdDuplicate
        End Get
    End Property
    Public ReadOnly Property ButtonFontPlus() As ToolStripButton
        Get
            Return Me.cmdFontPlus
        End Get
    End Property
    Public ReadOnly Property ButtonFontMinus() As ToolStripButton
        Get
            Return Me.cmdFontMinus
        End Get
    End Property
    Public ReadOnly Property ButtonMoveUp() As ToolStripButton
        Get
            Return Me.cmdRowUp
        End Get
    End Property
    Public ReadOnly Property ButtonMoveDown() As ToolStripButton
        Get
            Return Me.cmdRowDown
        End Get
    End Property

    ''' <summary>
    ''' Separators are exposed because no Show* property touches them, and a host hiding a whole
    ''' group of buttons must hide the adjacent separator itself.
    ''' </summary>
    Public ReadOnly Property ToolStripSep1() As ToolStripSeparator
        Get
            Return Me.ToolStripSeparator1
        End Get
    End Property
    Public ReadOnly Property ToolStripSep2() As ToolStripSeparator
        Get
            Return Me.ToolStripSeparator2
        End Get
    End Property
    Public ReadOnly Property ToolStripSep3() As ToolStripSeparator
        Get
            Return Me.ToolStripSeparator3
        End Get
    End Property

    ''' <summary>
    ''' The getter reads ToolStripItem.Visible, which reports whether the item is actually
    ''' displayed. It can therefore return False while the owning strip is hidden, even after True
    ''' was assigned.
    ''' </summary>
    Public Property ShowNew() As Boolean
        Get
            Return ButtonNew.Visible
        End Get
        Set(ByVal value As Boolean)
            ButtonNew.Visible = value
        End Set
    End Property


    Public Property ShowCut() As Boolean
        Get
            Return ButtonCut.Visible
        End Get
        Set(ByVal value As Boolean)
            ButtonCut.Visible = value
        End Set
    End Property
    Public Property ShowPaste() As Boolean
        Get
            Return ButtonPaste.Visible
        End Get
        Set(ByVal value As Boolean)
            ButtonPaste.Visible = value
        End Set
    End Property
    Public Property ShowEdit() As Boolean
        Get
            Return ButtonEdit.Visible
        End Get
        Set(ByVal value As Boolean)
            ButtonEdit.Visible = value
        End Set
    End Property
    Public Property ShowUndo() As Boolean
        Get
            Return ButtonUndo.Visible
        End Get
        Set(ByVal value As Boolean)
            ButtonUndo.Visible = value
        End Set
    End Property
    Public Property ShowRedo() As Boolean
        Get
            Return ButtonRedo.Visible
        End Get
        Set(ByVal value As Boolean)
            ButtonRedo.Visible = value
        End Set
    End Property

    Public Property ShowDelete() As Boolean
        Get
            Return ButtonDelete.Visible
        End Get
        Set(ByVal value As Boolean)
            ButtonDelete.Visible = value
        End Set
    End Property
    Public Property ShowCopy() As Boolean
        Get
            Return ButtonCopy.Visible
        End Get
        Set(ByVal value As Boolean)
            ButtonCopy.Visible = value
        End Set
    End Property
    Public Property ShowMoveUp() As Boolean
        Get
            Return ButtonMoveUp.Visible
        End Get
        Set(ByVal value As Boolean)
            ButtonMoveUp.Visible = value
        End Set
    End Property
    Public Property ShowMoveDown() As Boolean
        Get
            Return ButtonMoveDown.Visible
        End Get
        Set(ByVal value As Boolean)
            ButtonMoveDown.Visible = value
        End Set
    End Property

    Public Property ShowFontPlus() As Boolean
        Get
            Return ButtonFontPlus.Visible
        End Get
        Set(ByVal value As Boolean)
            ButtonFontPlus.Visible = value
        End Set
    End Property

    Public Property ShowFontMinus() As Boolean
        Get
            Return ButtonFontMinus.Visible
        End Get
        Set(ByVal value As Boolean)
            ButtonFontMinus.Visible = value
        End Set
    End Property

    ''' <summary>
    ''' ToolStrip creates a ToolStripButton for Items.Add(text, image), and the returned item is
    ''' converted to that type. The button is appended after the existing items with empty text, so
    ''' only the icon and tooltip identify it. Callers detect its clicks by comparing
    ''' OnItemClicked's e.ClickedItem with the returned reference.
    ''' </summary>
    Public Function AddButtonToToolbar(ByVal icon As Image, ByVal tooltipText As String) As ToolStripButton
        Dim TI As ToolStripItem = Me.ToolStrip1.Items.Add("", icon)
        TI.ToolTipText = tooltipText
        Return TI
    End Function

    ''' <summary>
    ''' Hides every item in the collection, including separators and run-time buttons, so every
    ''' Show* property reads False afterwards.
    ''' </summary>
    Public Sub HideAllButtons()
        For Each ti As ToolStripItem In Me.ToolStrip1.Items
            ti.Visible = False
        Next
    End Sub
    ''' <summary>
    ''' Makes every item visible again, which also undoes any earlier Show* = False. A host that
    ''' wants a partial toolbar must apply its Show* settings again after calling this.
    ''' </summary>
    Public Sub ShowAllButtons()
        For Each ti As ToolStripItem In Me.ToolStrip1.Items
            ti.Visible = True
        Next
    End Sub

End Class
