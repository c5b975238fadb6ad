''' <summary>
''' A reusable toolbar that wraps the ToolStrip1 strip and turns its clicks into named events that a
''' host form can handle. Each click first raises the general OnItemClicked event. If the clicked
''' item is one of the known buttons, a second event specific to that button follows. The buttons
''' and separators are exposed as read-only properties, and the Show* properties map directly onto
''' their Visible flags. The public methods can append extra icon buttons or hide and show every
''' item at once.
''' </summary>
Public Class CommonToolbar

#Region "Events"

    ''' <summary>
    ''' All button events share the usual (sender, EventArgs) shape. The sender is the clicked
    ''' ToolStripItem rather than the toolbar, and e is actually the ToolStripItemClickedEventArgs
    ''' from the strip.
    ''' </summary>
    Public Event OnNewClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Public Event OnEditClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Public Event OnDeleteClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Public Event OnCopyClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Public Event OnCutClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Public Event OnPasteClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Public Event OnUndoClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Public Event OnRedoClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Public Event OnFontPlusClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Public Event OnFontMinusClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Public Event OnMoveUpClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Public Event OnMoveDownClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
    ''' <summary>
    ''' Raised for every click, including clicks on buttons added through AddButtonToToolbar. Those
    ''' buttons have no dedicated event, so a host identifies them by comparing e.ClickedItem with
    ''' the button that call returned.
    ''' </summary>
    Public Event OnItemClicked(sender As Object, e As System.Windows.Forms.ToolStripItemClickedEventArgs)

    ''' <summary>
    ''' Dispatches by object identity (Is), so only the first matching button raises its specific
    ''' event. Any exception thrown by a subscriber to these events is caught here and shown through
    ''' MessageHandler. It does not reach the strip.
    ''' </summary>
    Private Sub ToolStrip1_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles ToolStrip1.ItemClicked
        Try

            ' Runs before the specific event, so general handlers always see a click first. If a
            ' general handler throws, the specific event for that click is skipped. Here the
            ' sender is the strip itself, unlike the specific events below.
            RaiseEvent OnItemClicked(sender, e)


            ' The names do not always match their events: cmAdd raises OnNewClick, cmdDel raises
            ' OnDeleteClick and cmdDuplicate raises OnCopyClick. For example, a click on
            ' cmdRowDown fails the first six tests and raises OnMoveDownClick.
            If (e.ClickedItem Is cmAdd) Then
                RaiseEvent OnNewClick(e.ClickedItem, e)
            Else
                If (e.ClickedItem Is cmdDel) Then
                    RaiseEvent OnDeleteClick(e.ClickedItem, e)
                Else
                    If (e.ClickedItem Is cmdEdit) Then
                        RaiseEvent OnEditClick(e.ClickedItem, e)
                    Else
                        If (e.ClickedItem Is cmdDuplicate) Then
                            RaiseEvent OnCopyClick(e.ClickedItem, e)
                        Else
                            If (e.ClickedItem Is cmdFontPlus) Then
                                RaiseEvent OnFontPlusClick(e.ClickedItem, e)
                            Else
                                If (e.ClickedItem Is cmdFontMinus) Then
                                    RaiseEvent OnFontMinusClick(e.ClickedItem, e)
                                Else
                                    If (e.ClickedItem Is cmdRowDown) Then
                                        RaiseEvent OnMoveDownClick(e.ClickedItem, e)
                                    Else
                                        If (e.ClickedItem Is cmdRowUp) Then
                                            RaiseEvent OnMoveUpClick(e.ClickedItem, e)
                                        Else
                                            If (e.ClickedItem Is cmdUndo) Then
                                                RaiseEvent OnUndoClick(e.ClickedItem, e)
                                            Else
                                                If (e.ClickedItem Is cmdRedo) Then
                                                    RaiseEvent OnRedoClick(e.ClickedItem, e)
                                                Else
                                                    If (e.ClickedItem Is cmdCut) Then
                                                        RaiseEvent OnCutClick(e.ClickedItem, e)
                                                    Else
                                                        ' This is the last test. Any item matching none of
                                                        ' the known buttons, such as a separator or an added
                                                        ' button, gets only the OnItemClicked event above.
                                                        If (e.ClickedItem Is cmdPaste) Then
                                                            RaiseEvent OnPasteClick(e.ClickedItem, e)
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If

        Catch exc As Exception
            '' Display errors
            MessageHandler.ShowErrorMessage(exc, "Error", Nothing, False)
        End Try
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' These properties give hosts direct access to each button, so they can change its Enabled
    ''' state, image or tooltip. The CType requires each field to hold a ToolStripButton or Nothing.
    ''' </summary>
    Public ReadOnly Property ButtonNew() As System.Windows.Forms.ToolStripButton
        Get
            Return CType(Me.cmAdd, System.Windows.Forms.ToolStripButton)
        End Get
    End Property

    Public ReadOnly Property ButtonEdit() As System.Windows.Forms.ToolStripButton
        Get
            Return CType(Me.cmdEdit, System.Windows.Forms.ToolStripButton)
        End Get
    End Property

    Public ReadOnly Property ButtonCut() As System.Windows.Forms.ToolStripButton
        Get
            Return CType(Me.cmdCut, System.Windows.Forms.ToolStripButton)
        End Get
    End Property

    Public ReadOnly Property ButtonPaste() As System.Windows.Forms.ToolStripButton
        Get
            Return CType(Me.cmdPaste, System.Windows.Forms.ToolStripButton)
        End Get
    End Property

    Public ReadOnly Property ButtonUndo() As System.Windows.Forms.ToolStripButton
        Get
            Return CType(Me.cmdUndo, System.Windows.Forms.ToolStripButton)
        End Get
    End Property

    Public ReadOnly Property ButtonRedo() As System.Windows.Forms.ToolStripButton
        Get
            Return CType(Me.cmdRedo, System.Windows.Forms.ToolStripButton)
        End Get
    End Property

    Public ReadOnly Property ButtonDelete() As System.Windows.Forms.ToolStripButton
        Get
            Return CType(Me.cmdDel, System.Windows.Forms.ToolStripButton)
        End Get
    End Property

    Public ReadOnly Property ButtonCopy() As System.Windows.Forms.ToolStripButton
        Get
            Return CType(Me.cmdDuplicate, System.Windows.Forms.ToolStripButton)
        End Get
    End Property

    Public ReadOnly Property ButtonFontPlus() As System.Windows.Forms.ToolStripButton
        Get
            Return CType(Me.cmdFontPlus, System.Windows.Forms.ToolStripButton)
        End Get
    End Property

    Public ReadOnly Property ButtonFontMinus() As System.Windows.Forms.ToolStripButton
        Get
            Return CType(Me.cmdFontMinus, System.Windows.Forms.ToolStripButton)
        End Get
    End Property

    Public ReadOnly Property ButtonMoveUp() As System.Windows.Forms.ToolStripButton
        Get
            Return CType(Me.cmdRowUp, System.Windows.Forms.ToolStripButton)
        End Get
    End Property

    Public ReadOnly Property ButtonMoveDown() As System.Windows.Forms.ToolStripButton
        Get
            Return CType(Me.cmdRowDown, System.Windows.Forms.ToolStripButton)
        End Get
    End Property

    ''' <summary>
    ''' The separators are exposed separately because none of the Show* properties change them. A
    ''' host that hides a group of buttons must hide the matching separator itself.
    ''' </summary>
    Public ReadOnly Property ToolStripSep1() As System.Windows.Forms.ToolStripSeparator
        Get
            Return CType(Me.ToolStripSeparator1, System.Windows.Forms.ToolStripSeparator)
        End Get
    End Property

    Public ReadOnly Property ToolStripSep2() As System.Windows.Forms.ToolStripSeparator
        Get
            Return CType(Me.ToolStripSeparator2, System.Windows.Forms.ToolStripSeparator)
        End Get
    End Property

    Public ReadOnly Property ToolStripSep3() As System.Windows.Forms.ToolStripSeparator
        Get
            Return CType(Me.ToolStripSeparator3, System.Windows.Forms.ToolStripSeparator)
        End Get
    End Property
#End Region

#Region "Public Properties"
    ''' <summary>
    ''' Each Show* property reads and writes Visible through its Button property. The WinForms
    ''' getter reports whether the item is actually displayed, so it can return False while the
    ''' toolbar itself is hidden, even after being set to True.
    ''' </summary>
    Public Property ShowNew() As Boolean
        Get
            Return Me.ButtonNew.Visible
        End Get
        Set(ByVal value As Boolean)
            Me.ButtonNew.Visible = value
        End Set
    End Property

    Public Property ShowCut() As Boolean
        Get
            Return Me.ButtonCut.Visible
        End Get
        Set(ByVal value As Boolean)
            Me.ButtonCut.Visible = value
        End Set
    End Property

    Public Property ShowPaste() As Boolean
        Get
            Return Me.ButtonPaste.Visible
        End Get
        Set(ByVal value As Boolean)
            Me.ButtonPaste.Visible = value
        End Set
    End Property

    Public Property ShowEdit() As Boolean
        Get
            Return Me.ButtonEdit.Visible
        End Get
        Set(ByVal value As Boolean)
            Me.ButtonEdit.Visible = value
        End Set
    End Property

    Public Property ShowUndo() As Boolean
        Get
            Return Me.ButtonUndo.Visible
        End Get
        Set(ByVal value As Boolean)
            Me.ButtonUndo.Visible = value
        End Set
    End Property

    Public Property ShowRedo() As Boolean
        Get
            Return Me.ButtonRedo.Visible
        End Get
        Set(ByVal value As Boolean)
            Me.ButtonRedo.Visible = value
        End Set
    End Property

    Public Property ShowDelete() As Boolean
        Get
            Return Me.ButtonDelete.Visible
        End Get
        Set(ByVal value As Boolean)
            Me.ButtonDelete.Visible = value
        End Set
    End Property

    Public Property ShowCopy() As Boolean
        Get
            Return Me.ButtonCopy.Visible
        End Get
        Set(ByVal value As Boolean)
            Me.ButtonCopy.Visible = value
        End Set
    End Property

    Public Property ShowMoveUp() As Boolean
        Get
            Return Me.ButtonMoveUp.Visible
        End Get
        Set(ByVal value As Boolean)
            Me.ButtonMoveUp.Visible = value
        End Set
    End Property

    Public Property ShowMoveDown() As Boolean
        Get
            Return Me.ButtonMoveDown.Visible
        End Get
        Set(ByVal value As Boolean)
            Me.ButtonMoveDown.Visible = value
        End Set
    End Property

    Public Property ShowFontPlus() As Boolean
        Get
            Return Me.ButtonFontPlus.Visible
        End Get
        Set(ByVal value As Boolean)
            Me.ButtonFontPlus.Visible = value
        End Set
    End Property

    Public Property ShowFontMinus() As Boolean
        Get
            Return Me.ButtonFontMinus.Visible
        End Get
        Set(ByVal value As Boolean)
            Me.ButtonFontMinus.Visible = value
        End Set
    End Property


#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Items.Add with text and an image creates a ToolStripButton, which is why the cast back
    ''' succeeds. The empty text gives an icon-only button, and the tooltip is then its only label.
    ''' The new button is appended after every existing item.
    ''' </summary>
    Public Function AddButtonToToolbar(ByVal icon As Image, ByVal tooltipText As String) As System.Windows.Forms.ToolStripButton
        Dim button As System.Windows.Forms.ToolStripItem

        ' Because the item is created here rather than being one of the known fields, its clicks
        ' come only through OnItemClicked or a Click handler the caller attaches.
        button = ToolStrip1.Items.Add("", icon)
        button.ToolTipText = tooltipText

        Return CType(button, System.Windows.Forms.ToolStripButton)
    End Function

    ''' <summary>
    ''' Loops over every item, including the separators and any added buttons. Afterwards every
    ''' Show* property reads False.
    ''' </summary>
    Public Sub HideAllButtons()
        For Each b As System.Windows.Forms.ToolStripItem In ToolStrip1.Items
            b.Visible = False
        Next b
    End Sub

    ''' <summary>
    ''' Makes every item visible again, including the separators, and overrides any earlier
    ''' individual Show* settings. A host that wants a few buttons can call HideAllButtons and then
    ''' set just those Show* properties to True.
    ''' </summary>
    Public Sub ShowAllButtons()
        For Each b As System.Windows.Forms.ToolStripItem In ToolStrip1.Items
            b.Visible = True
        Next b
    End Sub

#End Region

End Class
