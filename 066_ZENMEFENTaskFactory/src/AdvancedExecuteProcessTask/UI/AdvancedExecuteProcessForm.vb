' Edits the ordered list of command-line process steps stored on an SSIS task host. On load, the
' serialized step list and the fail-task flag are read from the task's properties, and the list is
' bound to the grid. Toolbar and in-row buttons then add, edit, delete or reorder steps, with the
' AddNewStep dialog used for adding and editing. The bound list is the shared state: every edit
' changes ProcessStep objects in place, and reordering swaps StepOrder values between a step and
' its nearest neighbour rather than moving list entries. Nothing is written back to the task until
' Save serializes the whole list and the checkbox, then closes the dialog with OK.
Imports System.ComponentModel
Imports DevExpress.XtraEditors.Controls
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Runtime.Design

Namespace AdvancedExecuteProcessTask.UI
Public Class AdvancedExecuteProcessForm
    Inherits BaseForm
#Region " Variables "

    Private _taskHost As TaskHost
    Private _connections As Connections
    Private _serviceProvider As IServiceProvider
    Private _taskName As String = String.Empty
    Private _connectionService As IDtsConnectionService
    Private _package As DtsContainer
    Private _variables As Variables
    Private _variableService As IDtsVariableService
    Private _ownerWindow As IWin32Window
    ''' <summary>
    ''' After LoadProperties this same list is the grid's DataSource, so helpers that read
    ''' GridControl1.DataSource and those that read _ProcessSteps see the same objects. It is
    ''' replaced by the deserialized list when the task already has steps.
    ''' </summary>
    Private _ProcessSteps As New List(Of ProcessStep)

#End Region

#Region " Constructor "

    Public Sub New(ByVal taskHost As TaskHost, ByVal connections As Connections, ByVal serviceProvider As IServiceProvider, connectionService As IDtsConnectionService, variableService As IDtsVariableService)
        Try
            ' Skin setup failures are swallowed so the form still initializes with default
            ' styling.
            DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Black"
            DevExpress.Skins.SkinManager.EnableFormSkins()
            DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()
        Catch ex As Exception

        End Try

        'The Me.InitializeComponent call is required for Windows Forms designer support.
        Me.InitializeComponent()

        Try
            CommonToolbar1.BackColor = Color.Transparent
            IsFreeTask = False
            _taskHost = taskHost
            _connections = connections
            _serviceProvider = serviceProvider
            _connectionService = connectionService
            _variableService = variableService
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
        End Try

    End Sub

#End Region

#Region " Event Handlers "

    Private Sub DTSWizardExecuteProcess_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try


            ' Must run before any grid helper, since they cast GridControl1.DataSource to a step
            ' list, which is only set here.
            LoadProperties()

            Me.TaskNameLabel.Text = "Advanced Execute Process Task"

            Me.TaskDescriptionLabel.Text = "Configure the properties below to execute command line processes"

            Me.IconPictureBox.Image = My.Resources.AdvancedExecuteProcess50x50

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
        End Try
    End Sub

    Private Sub SaveButton_Click(sender As Object, e As EventArgs) Handles SaveButton.Click
        Try


            'Do Save
            If _ProcessSteps IsNot Nothing Then

                ' This writes the steps and the flag even when the list is empty, so deleting
                ' every step is saved too.
                Dim psList As String = SharedMethods.SerializeListObject(Of ProcessStep)(_ProcessSteps)
                ' Stored as one serialized string property that LoadProperties reads back with the
                ' matching deserializer.
                SharedMethods.SetValue(_taskHost, "ProcessSteps", psList)
                SharedMethods.SetValue(_taskHost, "FailTaskIfStepUnsuccessful", FailTaskCheckbox.Checked)

            End If

            ' Setting DialogResult closes the modal form as accepted; on an exception it is never
            ' set, so the form stays open.
            DialogResult = DialogResult.OK

        Catch ex As Exception
            MessageHandler.ShowErrorMessage("An error occurred while trying to save the component." & ex.Message, "Error", Nothing, False)

        End Try

    End Sub

    Private Sub GridView1_ButtonClick(sender As System.Object, e As ButtonPressedEventArgs) Handles RepositoryItemButtonEdit1.ButtonClick
        Try

            ' Acts on the first selected row of the grid.
            Dim ps = CType(GridView1.GetRow(GridView1.GetSelectedRows(0)), ProcessStep)

            Dim index As Integer = CType(sender, DevExpress.XtraEditors.ButtonEdit).Properties.Buttons.IndexOf(e.Button)

            ' New Integer is zero, so only the first button of the in-row editor edits the step.
            If index = New Integer Then
                '012 Edit Step
                EditStep(ps)
            Else
                ' The remaining buttons are told apart by Tag; any tag other than "Up" moves the
                ' step down.
                If e.Button.Tag.ToString = "Up" Then
                    '014 Move Step Up
                    MoveUp(ps)
                Else
                    '015 Move Step Down
                    MoveDown(ps)
                End If
            End If

        Catch ex As Exception
            MessageHandler.ShowErrorMessage("An error occurred while trying to edit the step." & ex.Message, "Error", Nothing, False)

        End Try

    End Sub

    Private Sub MoveUp(s As ProcessStep)
        Try
            '014 Move Step Up

            Dim CurrentOrder As Integer = s.StepOrder

            ' The minimum is capped at 1, so with orders 1,2,3 the step at 1 returns here. With
            ' orders 2,3 the minimum is 1, and the step at 2 instead falls through to GetPrevStep,
            ' which finds nothing.
            If CurrentOrder = CalculateNewMinStepOrder() Then
                Return
            End If

            Dim other = GetPrevStep(CurrentOrder)

            If other Is Nothing Then
                Return
            End If

            ' Swaps orders with the nearest lower step. With orders 1,2,3, moving step 3 up gives
            ' it 2 and gives the former step 2 the order 3.
            s.StepOrder = other.StepOrder
            other.StepOrder = CurrentOrder

            ' Re-reads the bound list so the grid shows the changed order values.
            GridView1.RefreshData()
        Catch ex As Exception
            MessageHandler.ShowErrorMessage("An error occurred while moving the step up:" & ex.Message, "Error", Nothing, False)
        End Try

    End Sub

    Private Sub MoveDown(s As ProcessStep)
        Try
            '015 Move Step Down


            Dim CurrentOrder As Integer = s.StepOrder

            ' CalculateNewStepOrder returns the highest existing order, so the last step cannot
            ' move down.
            If CurrentOrder = CalculateNewStepOrder() Then
                Return
            End If

            Dim other = GetNextStep(CurrentOrder)

            If other Is Nothing Then
                Return
            End If

            ' Swaps with the nearest higher step, so gaps left by deletions (orders 1,4) are still
            ' crossed in one move.
            s.StepOrder = other.StepOrder
            other.StepOrder = CurrentOrder

            GridView1.RefreshData()
        Catch ex As Exception
            MessageHandler.ShowErrorMessage("An error occurred while moving down the step:" & ex.Message, "Error", Nothing, False)
        End Try

    End Sub

    Private Sub EditStep(s As ProcessStep)
        '012 Edit Step

        Using F As New AddNewStep(s, _taskHost.Variables, _package, _variableService, _serviceProvider)
        ' Every field is copied back from the dialog onto the same object that is in the bound
        ' list, so no re-insertion is needed.
        If F.ShowDialog() = Windows.Forms.DialogResult.OK Then
            '011 Save Step
            s.StepName = F.StepName
            s.StepCommand = F.StepCommand
            s.StepDescription = F.StepDescription
            s.WindowStyle = CType(F.WindowStyleLookupEdit.EditValue, ProcessWindowStyle)
            s.CommandTimeout = F.TimeoutTextbox.Text
            s.SuccessExitCode = F.ExitCodeTextbox.Text
            ' Choosing the SelectNewVariable entry clears the variable name to an empty string.
            If F.StandardOutputVariableCombobox.SelectedItem.ToString() <> SelectNewVariable Then
                s.StandardOutputVariable = F.StandardOutputVariableCombobox.SelectedItem
            Else
                s.StandardOutputVariable = String.Empty
            End If
            If F.ErrorOutputVariableComboBox.SelectedItem.ToString() <> SelectNewVariable Then
                s.ErrorOutputVariable = F.ErrorOutputVariableComboBox.SelectedItem.ToString()
            Else
                s.ErrorOutputVariable = String.Empty
            End If

            ' Assigning the text raises TextChanged, which writes it into the step at the grid's
            ' focused row.
            StepDescriptionTextbox.Text = s.StepDescription


            GridView1.RefreshData()
        End If
        End Using
    End Sub

    ''' <summary>
    ''' Returns the highest StepOrder, not one more. It returns 0 for an empty list or when the cast
    ''' or loop throws.
    ''' </summary>
    Private Function CalculateNewStepOrder(Optional lst As List(Of ProcessStep) = Nothing) As Integer
        Try
            Dim i As Integer = 0

            If lst Is Nothing Then
                lst = CType(GridControl1.DataSource, List(Of ProcessStep))
            End If

            For Each item In lst
                If item.StepOrder > i Then
                    i = item.StepOrder
                End If
            Next

            Return i
        Catch ex As Exception

        End Try

        Return 0

    End Function

    ''' <summary>
    ''' Starts at 1, so the result is the smaller of 1 and the lowest order. An empty list or a
    ''' failure yields 1.
    ''' </summary>
    Private Function CalculateNewMinStepOrder() As Integer
        Try
            Dim i As Integer = 1
            Dim lst As List(Of ProcessStep) = CType(GridControl1.DataSource, List(Of ProcessStep))

            For Each item In lst
                If item.StepOrder < i Then
                    i = item.StepOrder
                End If
            Next

            Return i
        Catch ex As Exception

        End Try

        Return 1

    End Function

    ''' <summary>
    ''' Finds the step with the largest order below the given one. With orders 1,3,5 and order 5 it
    ''' returns the step at 3. On equal orders the later list entry wins because of &gt;=, and
    ''' Nothing is returned when no order is lower.
    ''' </summary>
    Private Function GetPrevStep(order As Integer) As ProcessStep
        Dim lst As List(Of ProcessStep) = CType(GridControl1.DataSource, List(Of ProcessStep))
        Dim ret As ProcessStep = Nothing
        Dim prevorder As Integer = Integer.MinValue

        For Each s In lst
            If s.StepOrder < order Then
                If s.StepOrder >= prevorder Then
                    prevorder = s.StepOrder
                    ret = s
                End If
            End If
        Next

        Return ret
    End Function

    ''' <summary>
    ''' Mirror of GetPrevStep: the smallest order above the given one, the later entry on ties, and
    ''' Nothing when none is higher.
    ''' </summary>
    Private Function GetNextStep(order As Integer) As ProcessStep
        Dim lst As List(Of ProcessStep) = CType(GridControl1.DataSource, List(Of ProcessStep))
        Dim ret As ProcessStep = Nothing
        Dim prevorder As Integer = Integer.MaxValue

        For Each s In lst
            If s.StepOrder > order Then
                If s.StepOrder <= prevorder Then
                    prevorder = s.StepOrder
                    ret = s
                End If
            End If
        Next

        Return ret
    End Function

    Private Sub GridView1_FocusedRowChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs) Handles GridView1.FocusedRowChanged
        Try
            ' When no step is at the focused handle, the failure is ignored and the description
            ' box keeps its text.
            Dim ps = CType(GridView1.GetRow(e.FocusedRowHandle), ProcessStep)

            StepDescriptionTextbox.Text = ps.StepDescription
        Catch ex As Exception

        End Try
    End Sub

    Private Sub StepDescriptionTextbox_TextChanged(sender As Object, e As EventArgs) Handles StepDescriptionTextbox.TextChanged
        Try
            ' Writes straight into the step object, so the edited description is saved with the
            ' list on Save.
            Dim ps = CType(GridView1.GetRow(GridView1.FocusedRowHandle), ProcessStep)

            ps.StepDescription = StepDescriptionTextbox.Text
        Catch ex As Exception

        End Try
    End Sub

    Private Sub ExpressionsButton_Click(sender As System.Object, e As EventArgs) Handles ExpressionsButton.Click
        Try
            '004 Show Expressions Window
            ShowExpressionsWindow(_taskHost)

        Catch ex As Exception
            MessageHandler.ShowErrorMessage("An error occurred while trying to show the expressions window. " & ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    Private Sub CommonToolbar1_OnNewClick(sender As Object, e As EventArgs) Handles CommonToolbar1.OnNewClick
        Try

            ' This overload starts the dialog empty for a new step; the edit path passes the
            ' existing step instead.
            Dim F As New AddNewStep(_taskHost.Variables, _package, _variableService, _serviceProvider)
            If F.ShowDialog() = Windows.Forms.DialogResult.OK Then
                '010 Call Add New Step Dialog
                '011 Save Step
                Dim i As Integer = GetNextStepOrder()

                Dim s As New ProcessStep With {.StepCommand = F.StepCommand, .StepName = F.StepName, .StepOrder = i, .StepDescription = F.StepDescription, .CommandTimeout = F.TimeoutTextbox.Text, .SuccessExitCode = F.ExitCodeTextbox.Text, .WindowStyle = CType(F.WindowStyleLookupEdit.EditValue, ProcessWindowStyle)}

                ' Output variables are assigned only when something other than SelectNewVariable
                ' is chosen.
                If F.StandardOutputVariableCombobox.SelectedItem.ToString() <> SelectNewVariable Then
                    s.StandardOutputVariable = F.StandardOutputVariableCombobox.SelectedItem.ToString()
                End If

                If F.ErrorOutputVariableComboBox.SelectedItem.ToString() <> SelectNewVariable Then
                    s.ErrorOutputVariable = F.ErrorOutputVariableComboBox.SelectedItem.ToString()
                End If

                ' Adding to _ProcessSteps is enough, because it is the grid's data source;
                ' RefreshData makes the new row appear.
                _ProcessSteps.Add(s)

                GridView1.RefreshData()
            End If

        Catch ex As Exception
            MessageHandler.ShowErrorMessage("An error occurred while trying to add a new row. " & ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    Private Sub CommonToolbar1_OnEditClick(sender As Object, e As EventArgs) Handles CommonToolbar1.OnEditClick
        Try
            '012 Edit Step
            If GridView1.SelectedRowsCount > 0 Then
                Dim ps = CType(GridView1.GetRow(GridView1.GetSelectedRows(0)), ProcessStep)
                EditStep(ps)
            End If
        Catch ex As Exception
            MessageHandler.ShowMessage("An error occurred while trying to edit this step: " & ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)

        End Try

    End Sub

    Private Sub CommonToolbar1_OnDeleteClick(sender As Object, e As EventArgs) Handles CommonToolbar1.OnDeleteClick
        Try

            If GridView1.SelectedRowsCount > 0 Then
                Dim ps = CType(GridView1.GetRow(GridView1.GetSelectedRows(0)), ProcessStep)
                ' Only a Yes answer removes the step. The other steps keep their orders, so a gap
                ' may remain; the move helpers handle gaps by looking for the nearest neighbour.
                If System.Windows.Forms.MessageBox.Show("Are you sure you want to delete this step?", "Delete Step?", MessageBoxButtons.YesNo) = DialogResult.Yes Then
                    '013 Remove Step from list
                    _ProcessSteps.Remove(ps)
                    GridView1.RefreshData()
                End If

            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage("An error occurred while trying to delete the step." & ex.Message, "Error", Nothing, False)
        End Try


    End Sub

    Private Sub CommonToolbar1_OnMoveUpClick(sender As Object, e As EventArgs) Handles CommonToolbar1.OnMoveUpClick
        Try
            '014 Move Step Up
            If GridView1.SelectedRowsCount > 0 Then
                Dim ps = CType(GridView1.GetRow(GridView1.GetSelectedRows(0)), ProcessStep)
                MoveUp(ps)
            End If
        Catch ex As Exception
            MessageHandler.ShowMessage("An error occurred while trying to move this step up: " & ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        End Try

    End Sub

    Private Sub CommonToolbar1_OnMoveDownClick(sender As Object, e As EventArgs) Handles CommonToolbar1.OnMoveDownClick
        Try
            '015 Move Step Down
            If GridView1.SelectedRowsCount > 0 Then
                Dim ps = CType(GridView1.GetRow(GridView1.GetSelectedRows(0)), ProcessStep)
                MoveDown(ps)
            End If
        Catch ex As Exception
            MessageHandler.ShowMessage("An error occurred while trying to move this step down: " & ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        End Try

    End Sub

#End Region

#Region " Properties "

    Protected Overrides Property HelpLinkURL As String
        Get
            ' The getter always returns this fixed help key, and the setter ignores assigned
            ' values.
            Return "taskfactory-help-advancedexecuteprocess"
        End Get

        Set(value As String)

        End Set
    End Property

#End Region

#Region " Methods "

    Private Sub LoadProperties()
        '001 Load Process steps if they exist
        If SharedMethods.GetProperty(_taskHost, "ProcessSteps") IsNot Nothing Then
            ' Each property is used only when present and non-empty. Otherwise the empty list and
            ' the checkbox's designer state stay in place.
            If SharedMethods.GetProperty(_taskHost, "ProcessSteps").ToString.Length > 0 Then
                _ProcessSteps = SharedMethods.DeserializeListObject(Of ProcessStep)(SharedMethods.GetProperty(_taskHost, "ProcessSteps").ToString())
            End If
        End If

        If SharedMethods.GetProperty(_taskHost, "FailTaskIfStepUnsuccessful") IsNot Nothing Then
            If SharedMethods.GetProperty(_taskHost, "FailTaskIfStepUnsuccessful").ToString.Length > 0 Then
                ' Read through GetBoolProperty because the value was saved from the checkbox's
                ' Boolean.
                FailTaskCheckbox.Checked = SharedMethods.GetBoolProperty(_taskHost, "FailTaskIfStepUnsuccessful")
            End If
        End If

        'Bind the collection to the grid.
        GridControl1.DataSource = _ProcessSteps

    End Sub

    ''' <summary>
    ''' Unlike CalculateNewStepOrder, this reads _ProcessSteps directly and adds 1, giving the order
    ''' for a step appended at the end.
    ''' </summary>
    Private Function GetNextStepOrder() As Integer
        Dim i As Integer = 0

        For Each item In _ProcessSteps
            If item.StepOrder > i Then
                i = item.StepOrder
            End If
        Next

        Return i + 1
    End Function

#End Region


End Class
End Namespace
