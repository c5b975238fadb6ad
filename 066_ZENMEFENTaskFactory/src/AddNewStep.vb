' Provides a dialog for entering or editing one process step: its name, command, description,
' timeout, success exit code, window style and the variables that receive standard and error
' output. Each constructor fills the controls, either from an existing step or with defaults, and
' then builds a tree of the task's variables split into user and system groups. Dragging a
' variable node onto the command memo inserts its qualified name wrapped in double braces at the
' drop point. Choosing "<Create New Variable...>" in either output combo prompts through the
' designer variable service and reloads both combos. Save closes the dialog with OK only when name
' and command are non-blank.
Imports Microsoft.SqlServer.Dts.Runtime.Design
Imports Microsoft.SqlServer.Dts.Runtime
Imports System
Imports System.Windows.Forms.TreeNode
Imports System.Windows.Forms
Imports DevExpress.Skins
Imports DevExpress.LookAndFeel
Imports DevExpress.Utils
Imports System.ComponentModel

Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors
Imports ZENMEFEN.TaskFactory.AdvancedExecuteProcessTask
Imports Microsoft.SqlServer.Dts.Design
Imports System.Windows.Forms.VisualStyles


Public Class AddNewStep
    ''' <summary>
    ''' Fills the tree and both output combos, and is checked again when a node is dropped so that
    ''' only real variable names are inserted.
    ''' </summary>
    Dim taskVariables As Variables = Nothing
    ''' <summary>
    ''' Image indices into ControlsHelper.SmallImageList, used by LoadTree and AddVariableNode for
    ''' group and variable nodes.
    ''' </summary>
    Private Const menuVariables As Integer = 36
    Private Const menuSysVariables As Integer = 35
    Private Const menuVariable As Integer = 34
    Private taskContainer As DtsContainer
    Private variableService As IDtsVariableService
    Private win32Window As System.Windows.Forms.IWin32Window
    Private serviceProvider As IServiceProvider

    ''' <summary>
    ''' Edit constructor. Timeout and exit code are shown as text through ToString. Any failure
    ''' while filling is reported in an error box instead of being thrown, so the form can open only
    ''' partly filled.
    ''' </summary>
    Public Sub New(ByVal pStep As ProcessStep, ByVal variables As Variables, ByVal dtsContainer As DtsContainer, ByVal variableService As IDtsVariableService, ByVal serviceProvider As IServiceProvider)

        ' This call is required by the Windows Form Designer.
        ControlsHelper.InitSkin()
        InitializeComponent()
        Try
            ' Add any initialization after the InitializeComponent() call.
            Me.StepNameTextbox.Text = pStep.StepName
            Me.StepCommandTextbox.Text = pStep.StepCommand
            Me.StepDescriptionTextbox.Text = pStep.StepDescription
            Me.TimeoutTextbox.Text = pStep.CommandTimeout.ToString
            Me.ExitCodeTextbox.Text = pStep.SuccessExitCode.ToString
            Me.taskVariables = variables
            Me.taskContainer = dtsContainer
            Me.variableService = variableService
            Me.serviceProvider = serviceProvider
            ' The enum items must be loaded before EditValue is set, so the step's stored style
            ' can match an item.
            CommonMethods.LoadComboBoxWithEnum(Me.WindowStyleLookupEdit, GetType(ProcessWindowStyle), "Choose Window Style")
            Me.WindowStyleLookupEdit.EditValue = pStep.WindowStyle
            ' The step's stored variable name is passed as the initial selection, and only
            ' String-typed variables are offered.
            CommonMethods.LoadVariablesIntoComboBox(Me.StandardOutputVariableCombobox, pStep.StandardOutputVariable, variables, TypeCode.String)
            CommonMethods.LoadVariablesIntoComboBox(Me.ErrorOutputVariableComboBox, pStep.ErrorOutputVariable, variables, TypeCode.String)

            LoadTree()
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' New-step constructor. It defaults to a Hidden window style and no output variable. A failure
    ''' here, including one during skin setup, is shown as an information message.
    ''' </summary>
    Public Sub New(ByVal variables As Variables, ByVal dtsContainer As DtsContainer, ByVal variableService As IDtsVariableService, ByVal serviceProvider As IServiceProvider)
        Try
            ControlsHelper.InitSkin()
            ' This call is required by the Windows Form Designer.
            InitializeComponent()
            ' Add any initialization after the InitializeComponent() call.
            Me.taskVariables = variables
            Me.taskContainer = dtsContainer
            Me.variableService = variableService
            Me.serviceProvider = serviceProvider
            CommonMethods.LoadComboBoxWithEnum(Me.WindowStyleLookupEdit, GetType(ProcessWindowStyle), "Choose Window Style")
            Me.WindowStyleLookupEdit.EditValue = ProcessWindowStyle.Hidden
            ' String.Empty as the selection name means no existing variable is preselected.
            CommonMethods.LoadVariablesIntoComboBox(Me.StandardOutputVariableCombobox, String.Empty, variables, TypeCode.String)
            CommonMethods.LoadVariablesIntoComboBox(Me.ErrorOutputVariableComboBox, String.Empty, variables, TypeCode.String)
            LoadTree()
        Catch ex As Exception
            MessageHandler.ShowMessage("Could not load form. " & ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Read live from the text box, so the value reflects whatever is in the control when the
    ''' caller reads it.
    ''' </summary>
    Public ReadOnly Property StepName() As String
        Get
            Return Me.StepNameTextbox.Text
        End Get

    End Property

    Public ReadOnly Property StepCommand() As String
        Get
            Return Me.StepCommandTextbox.Text
        End Get

    End Property

    Public ReadOnly Property StepDescription() As String
        Get
            Return Me.StepDescriptionTextbox.Text
        End Get

    End Property

    Private Sub SaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveButton.Click
        ' Trim makes a whitespace-only value count as empty. Returning without setting
        ' DialogResult keeps the dialog open. The name is checked first, so the user sees one
        ' message at a time.
        If Me.StepNameTextbox.Text.Trim.Length = 0 Then
            Dim dialog As Windows.Forms.DialogResult = MessageHandler.ShowMessage("Please enter the step name", "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
            Return
        ElseIf Me.StepCommandTextbox.Text.Trim.Length = 0 Then
            MessageHandler.ShowMessage("Please enter the step command", "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
            Return
        End If

        ' Setting DialogResult on a modal form closes it and returns OK to the caller.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Function CheckDataFromTree(ByVal obj As System.Windows.Forms.IDataObject) As System.Windows.Forms.TreeNode
        ' Returns Nothing when the drag payload is not a TreeNode, so drags from other sources are
        ' ignored.
        Return TryCast(obj.GetData(GetType(System.Windows.Forms.TreeNode)), System.Windows.Forms.TreeNode)
    End Function

    Private Sub StepCommandTextbox_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles StepCommandTextbox.DragEnter
        Try
            'Check if this is the right type of data
            If CheckDataFromTree(e.Data) Is Nothing Then
                Return
            End If

            'Put effect
            e.Effect = DragDropEffects.Copy

            'Give focus to textBox
            Me.StepCommandTextbox.Focus()


        Catch ex As System.Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try

    End Sub

    Public Function GetTextBoxFromMemoEdit(ByVal txtEdit As MemoEdit) As System.Windows.Forms.TextBox
        ' Reaches the editing control inside the MemoEdit by taking its child at index 3 and
        ' casting it to TextBoxMaskBox. The drop and drag-over helpers need that plain TextBox. If
        ' the cast fails, the callers' Catch blocks report the error.
        Return CType(CType(txtEdit, System.Windows.Forms.Control).Controls(3), TextBoxMaskBox)
    End Function

    Private Sub StepCommandTextbox_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles StepCommandTextbox.DragDrop
        'Check if we have the node
        Try
            Dim data As System.Windows.Forms.TreeNode = CheckDataFromTree(e.Data)
            If Not data Is Nothing Then
                ' The node text is the variable key. Group nodes such as "User Variables" are not
                ' in the collection, so dropping one does nothing.
                Dim variableKey As String = data.Text
                If Not Me.taskVariables.Contains(variableKey) Then Return
                Dim selectedVariable = Me.taskVariables(variableKey)

                ' For example, dropping the node "User::Path" inserts "{{User::Path}}".
                Dim TextToInsert As String = "{{" + variableKey + "}}"

                ' The drop's screen coordinates are passed so the helper can place the text at the
                ' pointer rather than at the end.
                ControlsHelper.DragDropOnTextBox(GetTextBoxFromMemoEdit(StepCommandTextbox), TextToInsert, e.X, e.Y, True)
            End If

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Clears and rebuilds the whole tree: a root "Variables" node with user and system group
    ''' nodes. Each variable is placed by its SystemVariable flag. The root and the user group are
    ''' expanded, while the system group stays collapsed.
    ''' </summary>
    Private Sub LoadTree()
        Try

            treeViewVariablesFunctions.ImageList = ControlsHelper.SmallImageList
            treeViewVariablesFunctions.Nodes.Clear()

            Dim variableNode = treeViewVariablesFunctions.Nodes.Add("Variables", "Variables", menuVariables, menuVariables)
            variableNode.Expand()

            Dim userVariables As TreeNode = variableNode.Nodes.Add("User Variables", "User Variables", menuVariables, menuVariables)
            userVariables.Tag = "Variables"

            Dim systemVariables As TreeNode = variableNode.Nodes.Add("SystemVariables", "System Variables", menuSysVariables, menuSysVariables)

            For Each currentVariable As Variable In taskVariables
                If currentVariable.SystemVariable Then
                    AddVariableNode(systemVariables, currentVariable)
                Else
                    AddVariableNode(userVariables, currentVariable)
                End If
            Next

            userVariables.Expand()

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)

        End Try


    End Sub

    ''' <summary>
    ''' Adds a node whose key and label are the qualified name and whose Tag holds the same name in
    ''' @[...] form. Drops use the label, not the Tag.
    ''' </summary>
    Private Sub AddVariableNode(ByVal groupNode As System.Windows.Forms.TreeNode, ByVal var As Variable)
        If var.SystemVariable Then
            groupNode.Nodes.Add(var.QualifiedName, var.QualifiedName, menuVariable, menuVariable).Tag = String.Format("@[{0}]", var.QualifiedName)
        Else
            groupNode.Nodes.Add(var.QualifiedName, var.QualifiedName, menuVariable, menuVariable).Tag = String.Format("@[{0}]", var.QualifiedName)
        End If
    End Sub

    Private Sub StepCommandTextbox_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles StepCommandTextbox.DragOver
        Try
            ' Called on every pointer move with screen coordinates, so the target text box can
            ' follow the pointer before the drop.
            ControlsHelper.DragOverTextBox(GetTextBoxFromMemoEdit(StepCommandTextbox), e.X, e.Y, True)
        Catch ex As System.Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try

    End Sub

    Private Sub treeViewVariablesFunctions_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles treeViewVariablesFunctions.ItemDrag
        Try
            ' Any node can start a drag, including group nodes. DragDrop filters them out later.
            Dim node As System.Windows.Forms.TreeNode = TryCast(e.Item, System.Windows.Forms.TreeNode)
            If Not node Is Nothing Then
                ' The node itself becomes the payload, which is the type CheckDataFromTree looks
                ' for.
                DoDragDrop(node, DragDropEffects.Copy)
            End If

        Catch ex As System.Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    Private Sub StandardOutputVariableCombobox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles StandardOutputVariableCombobox.SelectedIndexChanged
        Try
            ' An empty selection is ignored.
            If StandardOutputVariableCombobox.SelectedItem Is Nothing Then Return
            ' This sentinel entry triggers creation of a variable rather than selection of one.
            If StandardOutputVariableCombobox.SelectedItem.ToString = "<Create New Variable...>" Then
                ' The service is fetched again from the provider, replacing the instance passed to
                ' the constructor.
                Me.variableService = TryCast(serviceProvider.GetService(GetType(IDtsVariableService)), Microsoft.SqlServer.Dts.Runtime.Design.IDtsVariableService)
                ' The user is prompted with "StandardOutputVar" as the suggested name, scoped to
                ' the task container.
                Dim aVariable As Microsoft.SqlServer.Dts.Runtime.Variable = Me.variableService.PromptAndCreateVariable(Me, Me.taskContainer, "StandardOutputVar")
                If Not aVariable Is Nothing Then
                    ' Both combos are reloaded so the new variable appears in each. The other
                    ' combo keeps its current selection by its displayed text.
                    CommonMethods.LoadVariablesIntoComboBox(Me.StandardOutputVariableCombobox, aVariable.Name, Me.taskVariables, TypeCode.String)
                    CommonMethods.LoadVariablesIntoComboBox(Me.ErrorOutputVariableComboBox, Me.ErrorOutputVariableComboBox.SelectedItem.ToString, Me.taskVariables, TypeCode.String)
                Else
                    ' On cancel, the combo reverts to index 0 so the sentinel does not stay
                    ' selected.
                    Me.StandardOutputVariableCombobox.SelectedIndex = 0
                End If
            End If

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)

        End Try
    End Sub

    ''' <summary>
    ''' Mirrors the standard-output handler, with "ErrorOutputVar" as the suggested name and the
    ''' combos' roles swapped.
    ''' </summary>
    Private Sub ErrorOutputVariableComboBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ErrorOutputVariableComboBox.SelectedIndexChanged
        Try
            If ErrorOutputVariableComboBox.SelectedItem Is Nothing Then Return
            If ErrorOutputVariableComboBox.SelectedItem.ToString = "<Create New Variable...>" Then
                Me.variableService = TryCast(serviceProvider.GetService(GetType(IDtsVariableService)), Microsoft.SqlServer.Dts.Runtime.Design.IDtsVariableService)
                Dim aVariable As Microsoft.SqlServer.Dts.Runtime.Variable = Me.variableService.PromptAndCreateVariable(Me, Me.taskContainer, "ErrorOutputVar")
                If Not aVariable Is Nothing Then
                    CommonMethods.LoadVariablesIntoComboBox(Me.ErrorOutputVariableComboBox, aVariable.Name, Me.taskVariables, TypeCode.String)
                    ' The standard-output combo is rebuilt with its current text as the selection,
                    ' so its choice survives the reload.
                    CommonMethods.LoadVariablesIntoComboBox(Me.StandardOutputVariableCombobox, Me.StandardOutputVariableCombobox.SelectedItem.ToString, Me.taskVariables, TypeCode.String)
                Else
                    ' On cancel, the combo reverts to the first entry.
                    Me.ErrorOutputVariableComboBox.SelectedIndex = 0
                End If
            End If

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)

        End Try
    End Sub
End Class
