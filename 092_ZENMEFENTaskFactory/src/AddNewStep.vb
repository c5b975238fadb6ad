' A dialog for creating or editing one process step: its name, command, description, timeout,
' success exit code, window style, and two string variables that receive standard and error
' output. Each constructor fills the controls, from an existing ProcessStep or from defaults, then
' builds a tree of the package variables split into user and system branches. Dragging a variable
' node onto the command memo inserts a "{{name}}" token at the drop point. Picking "<Create New
' Variable...>" in either output combo asks the DTS variable service for a new variable and
' reloads both combos. Save sets DialogResult to OK only when name and command are non-blank.
Imports DevExpress.XtraEditors
Imports ZENMEFEN.TaskFactory.AdvancedExecuteProcessTask
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Runtime.Design

Public Class AddNewStep
    ''' <summary>
    ''' Package variables collection, set by both constructors and then read to fill the tree and
    ''' combos and to check dropped names.
    ''' </summary>
    Private mVariables As Variables = Nothing
    ''' <summary>
    ''' Indexes into ControlsHelper.SmallImageList used by PopulateTreeView: the expanded image for
    ''' the root and User Variables, the non-expanded one for System Variables, and the variable
    ''' image for every leaf.
    ''' </summary>
    Private Const EXPANDEDNODEIMAGEINDEXID As Integer = 36
    Private Const NONEXPANDEDNODEIMAGEINDEXID As Integer = 35
    Private Const VARIABLEIMAGEINDEXID As Integer = 34
    Private dtsContainer As DtsContainer
    ''' <summary>
    ''' Stored by the constructors, but each output combo handler overwrites it with a fresh lookup
    ''' from mServiceProvider before use.
    ''' </summary>
    Private mDtsVariableService As IDtsVariableService
    Private parentWindow As IWin32Window
    Private mServiceProvider As IServiceProvider

    ''' <summary>
    ''' Edit constructor; unlike the add constructor, InitSkin and InitializeComponent sit outside
    ''' the Try, so failures there reach the caller instead of the message box.
    ''' </summary>
    Public Sub New(ByVal pStep As ProcessStep, ByVal variables As Variables, ByVal dtsContainer As DtsContainer, _
                   ByVal variableService As IDtsVariableService, ByVal serviceProvider As IServiceProvider)
        ControlsHelper.InitSkin()

        ''Constructor for editing
        InitializeComponent()
        ' A failure partway leaves the controls filled up to that point, and the error is only
        ' shown, not rethrown.
        Try
            StepNameTextbox.Text = pStep.StepName
            StepCommandTextbox.Text = pStep.StepCommand
            StepDescriptionTextbox.Text = pStep.StepDescription
            TimeoutTextbox.Text = pStep.CommandTimeout.ToString ' NOTE: this is in seconds
            ExitCodeTextbox.Text = pStep.SuccessExitCode.ToString
            mVariables = variables
            Me.dtsContainer = dtsContainer
            Me.mDtsVariableService = variableService
            Me.mServiceProvider = serviceProvider
            ' The enum items are loaded before EditValue is assigned, so the stored window style
            ' can match a loaded item.
            CommonMethods.LoadComboBoxWithEnum(WindowStyleLookupEdit, GetType(System.Diagnostics.ProcessWindowStyle), "Choose Window Style")
            WindowStyleLookupEdit.EditValue = pStep.WindowStyle
            ' Both output combos get the step's stored variable name as the selection and
            ' TypeCode.String as the type argument.
            CommonMethods.LoadVariablesIntoComboBox(StandardOutputVariableCombobox, pStep.StandardOutputVariable, variables, TypeCode.String)
            CommonMethods.LoadVariablesIntoComboBox(ErrorOutputVariableComboBox, pStep.ErrorOutputVariable, variables, TypeCode.String)
            PopulateTreeView()
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex, "Error", Nothing, False)
        End Try
    End Sub

    Public Sub New(ByVal variables As Variables, ByVal dtsContainer As DtsContainer, ByVal variableService As IDtsVariableService, ByVal serviceProvider As IServiceProvider)
        ''Constructor for adding new 
        Try
            ControlsHelper.InitSkin()
            InitializeComponent()
            mVariables = variables
            Me.dtsContainer = dtsContainer
            Me.mDtsVariableService = variableService
            Me.mServiceProvider = serviceProvider
            CommonMethods.LoadComboBoxWithEnum(WindowStyleLookupEdit, GetType(System.Diagnostics.ProcessWindowStyle), "Choose Window Style")
            ' New steps default to a hidden process window.
            WindowStyleLookupEdit.EditValue = ProcessWindowStyle.Hidden
            ' Passes String.Empty where the edit constructor passes the step's stored variable
            ' name.
            CommonMethods.LoadVariablesIntoComboBox(StandardOutputVariableCombobox, String.Empty, variables, TypeCode.String)
            CommonMethods.LoadVariablesIntoComboBox(ErrorOutputVariableComboBox, String.Empty, variables, TypeCode.String)
            PopulateTreeView()
        Catch ex As Exception
            ' This constructor reports load failures as an informational message rather than
            ' through ShowErrorMessage.
            MessageHandler.ShowMessage("Could not load form. " & ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' These three properties read the controls live, so values are current whenever the caller
    ''' reads them, typically after the dialog returns OK.
    ''' </summary>
    Public ReadOnly Property StepName() As String
        Get
            Return StepNameTextbox.Text
        End Get
    End Property

    Public ReadOnly Property StepCommand() As String
        Get
            Return StepCommandTextbox.Text
        End Get
    End Property

    Public ReadOnly Property StepDescription() As String
        Get
            Return StepDescriptionTextbox.Text
        End Get
    End Property

    Private Sub SaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles SaveButton.Click
        ' Basic validation
        If StepNameTextbox.Text.Trim().Length = 0 Then
            MessageHandler.ShowMessage("Please enter the step name", "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
            Exit Sub
        End If
        If StepCommandTextbox.Text.Trim().Length = 0 Then
            MessageHandler.ShowMessage("Please enter the step command", "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
            Exit Sub
        End If
        ' Setting DialogResult closes a form shown modally; the early Exit Sub paths leave it open
        ' for correction.
        DialogResult = DialogResult.OK
    End Sub

#Region " Drag and Drop Routines "

    ''' <summary>
    ''' Returns Nothing when the dragged data is not a TreeNode, which DragEnter and DragDrop use as
    ''' their gate.
    ''' </summary>
    Private Function GetDragNode(ByVal data As IDataObject) As TreeNode
        Dim node As TreeNode
        ' Try to retrieve a TreeNode from the DataObject
        node = TryCast(data.GetData(GetType(TreeNode)), TreeNode)
        Return node
    End Function

    Private Sub txtExpression_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles StepCommandTextbox.DragEnter
        Try
            ' Only TreeNode data gets the Copy effect; anything else keeps the default effect and
            ' cannot be dropped.
            If GetDragNode(e.Data) IsNot Nothing Then
                ' The actions that will occur in this event if the data type is acceptable
                e.Effect = DragDropEffects.Copy
                ' Give the text area focus
                StepCommandTextbox.Focus()
            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the inner text box of the memo by fixed child index so ControlsHelper can work on a
    ''' plain TextBox during drag-over and drop.
    ''' </summary>
    Public Function GetTextBoxFromMemoEdit(ByVal txtEdit As MemoEdit) As System.Windows.Forms.TextBox
        'control 3 is the text box inside the meomedit with drag/drop capabilities
        Return CType(txtEdit.Controls(3), TextBoxMaskBox)
    End Function

    'Handles the drag drop of the variables to the step command
    Private Sub StepCommandTextbox_DragDrop(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles StepCommandTextbox.DragDrop
        Try
            ' Branch nodes also pass GetDragNode, since ItemDrag starts a drag for any node.
            Dim nd As TreeNode = GetDragNode(e.Data)
            If nd IsNot Nothing Then
                Dim variableName As String = nd.Text
                ' Branch labels such as "System Variables" are not variable names, so the Contains
                ' check silently ignores them.
                If Not mVariables.Contains(variableName) Then Return
                ' Get the variable represented by the drag-drop source node
                Dim Var As Variable = mVariables(variableName)
                ' The token wraps the node text, which is the qualified name, e.g. dragging
                ' "User::Path" inserts "{{User::Path}}"; the "@[...]" form in the node's Tag is
                ' not used here.
                Dim dragDropText As String = "{{" & variableName & "}}"
                ' Passes the drop's screen coordinates so the helper can place the token at the
                ' pointer.
                ControlsHelper.DragDropOnTextBox(GetTextBoxFromMemoEdit(StepCommandTextbox), dragDropText, e.X, e.Y, True)
            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    Private Sub PopulateTreeView()
        Try
            treeViewVariablesFunctions.ImageList = ControlsHelper.SmallImageList
            ' Clearing first keeps a repeated call from duplicating nodes.
            treeViewVariablesFunctions.Nodes.Clear()

            ' #. INIT TRUNK: Variable root 
            Dim mVariableRootBranch As TreeNode = treeViewVariablesFunctions.Nodes.Add("Variables", "Variables", EXPANDEDNODEIMAGEINDEXID, EXPANDEDNODEIMAGEINDEXID)
            mVariableRootBranch.Expand()

            ' #. CREATE BRANCH: Add "User Variables" branch to the ROOT
            Dim mUserVariablesBranch As TreeNode = mVariableRootBranch.Nodes.Add("User Variables", "User Variables", EXPANDEDNODEIMAGEINDEXID, EXPANDEDNODEIMAGEINDEXID)
            ' add a marker tag to the branch to disable dragging of the whole branch
            mUserVariablesBranch.Tag = "Variables"
            ' #. CREATE BRANCH: Add "System Variables" branch to the ROOT
            Dim mSystemVariablesBranch As TreeNode = mVariableRootBranch.Nodes.Add("SystemVariables", "System Variables", NONEXPANDEDNODEIMAGEINDEXID, NONEXPANDEDNODEIMAGEINDEXID)
            ' Add the system variable into the Variable ROOT, System Variables ROOT 
            For Each tempVariable As Variable In mVariables
                ' Each variable goes to exactly one branch, decided by its SystemVariable flag.
                If tempVariable.SystemVariable Then
                    ' branches to the System Variables from the variable root
                    TreeViewAddVariable(mSystemVariablesBranch, tempVariable)
                Else
                    ' branches to the user variables This goes to User Variables ROOT
                    TreeViewAddVariable(mUserVariablesBranch, tempVariable)
                End If
            Next

            ' #. Expand User Variables branch
            mUserVariablesBranch.Expand() ' because we would like to see the user variables, but generally collapse System Variables
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Both branches build the same node: key and text are the qualified name and Tag is
    ''' "@[qualified name]", e.g. "System::PackageName" gets Tag "@[System::PackageName]".
    ''' </summary>
    Private Sub TreeViewAddVariable(ByVal parent As TreeNode, ByVal var As Variable)
        If var.SystemVariable Then
            Dim variableNode As TreeNode = parent.Nodes.Add(var.QualifiedName, var.QualifiedName, VARIABLEIMAGEINDEXID, VARIABLEIMAGEINDEXID)
            variableNode.Tag = String.Format("@[{0}]", var.QualifiedName)
        Else
            Dim variableNode As TreeNode = parent.Nodes.Add(var.QualifiedName, var.QualifiedName, VARIABLEIMAGEINDEXID, VARIABLEIMAGEINDEXID)
            variableNode.Tag = String.Format("@[{0}]", var.QualifiedName)
        End If

    End Sub

    Private Sub StepCommandTextbox_DragOver(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles StepCommandTextbox.DragOver
        Try
            ' Runs on every DragOver, passing the current pointer coordinates and the memo's inner
            ' text box to the helper.
            ControlsHelper.DragOverTextBox(GetTextBoxFromMemoEdit(StepCommandTextbox), e.X, e.Y, True)
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    Private Sub treeViewVariablesFunctions_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles treeViewVariablesFunctions.ItemDrag
        Try
            ' Any node can start a drag; filtering of non-variable nodes happens only at drop
            ' time.
            Dim node As TreeNode = TryCast(e.Item, TreeNode)

            If node IsNot Nothing Then
                DoDragDrop(node, DragDropEffects.Copy)
            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    Private Sub StandardOutputVariableCombobox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles StandardOutputVariableCombobox.SelectedIndexChanged
        Try
            ' Ordinary variable picks return here; only the create entry goes on.
            If StandardOutputVariableCombobox.SelectedItem Is Nothing Then Exit Sub
            If StandardOutputVariableCombobox.SelectedItem.ToString <> "<Create New Variable...>" Then Exit Sub
            ''---------------------------------------------------------------------------------------------------------------
            mDtsVariableService = TryCast(mServiceProvider.GetService(GetType(IDtsVariableService)), IDtsVariableService)
            ' "StandardOutputVar" is passed as the suggested name; a cancelled prompt yields
            ' Nothing.
            Dim var As Variable = mDtsVariableService.PromptAndCreateVariable(Me, dtsContainer, "StandardOutputVar")
            If var IsNot Nothing Then
                ' Both combos are reloaded so each includes the new variable; the other combo
                ' keeps its choice by passing its current item text as the selection.
                CommonMethods.LoadVariablesIntoComboBox(StandardOutputVariableCombobox, var.Name, mVariables, TypeCode.String)
                CommonMethods.LoadVariablesIntoComboBox(ErrorOutputVariableComboBox, ErrorOutputVariableComboBox.SelectedItem.ToString, mVariables, TypeCode.String)
            Else
                ' Setting SelectedIndex raises this handler again, which exits at the text check
                ' because index 0 is not the create entry.
                StandardOutputVariableCombobox.SelectedIndex = 0 ' Jump back to <None> item
            End If
            ''---------------------------------------------------------------------------------------------------------------

            ' Reload the variable dropdowns, to include the new variable           
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    Private Sub ErrorOutputVariableCombobox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ErrorOutputVariableComboBox.SelectedIndexChanged
        Try
            If ErrorOutputVariableComboBox.SelectedItem Is Nothing Then Exit Sub
            If ErrorOutputVariableComboBox.SelectedItem.ToString <> "<Create New Variable...>" Then Exit Sub
            ''---------------------------------------------------------------------------------------------------------------
            mDtsVariableService = TryCast(mServiceProvider.GetService(GetType(IDtsVariableService)), IDtsVariableService)
            ' Mirrors the standard-output handler with "ErrorOutputVar" as the suggested name.
            Dim var As Variable = mDtsVariableService.PromptAndCreateVariable(Me, dtsContainer, "ErrorOutputVar")
            If var IsNot Nothing Then
                CommonMethods.LoadVariablesIntoComboBox(ErrorOutputVariableComboBox, var.Name, mVariables, TypeCode.String)
                ' Reloads the standard-output combo with its current text as the selection so its
                ' choice survives.
                CommonMethods.LoadVariablesIntoComboBox(StandardOutputVariableCombobox, StandardOutputVariableCombobox.SelectedItem.ToString, mVariables, TypeCode.String)
            Else
                ' Resetting raises this handler again, which returns at the text check.
                ErrorOutputVariableComboBox.SelectedIndex = 0 ' Jump back to <None> item
            End If
            ''---------------------------------------------------------------------------------------------------------------

            ' Reload the variable dropdowns, to include the new variable           

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

#End Region


End Class
