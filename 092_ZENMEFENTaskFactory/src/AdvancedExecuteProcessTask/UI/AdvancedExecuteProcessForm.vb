' Provides the editor dialog for a task that runs an ordered list of command-line process steps in
' a SQL Server Integration Services package. On load it reads the serialized step list and the
' fail-on-unsuccessful-step flag from the task host and binds that list to a DevExpress grid. The
' toolbar and the in-row buttons then add, edit, delete and reorder steps by changing this one
' shared list. Reordering swaps StepOrder values between neighbouring steps and leaves the items
' where they are in the list. Nothing reaches the task host until Save serializes the list and
' flag back into its properties and closes with OK.
Imports Microsoft.SqlServer.Dts.Runtime
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraEditors.Controls
Imports System.Windows.Forms
Imports ZENMEFEN.TaskFactory.Common.UI
Imports Microsoft.SqlServer.Dts.Runtime.Design
Imports ZENMEFEN.TaskFactory.Common
Imports Microsoft.DataTransformationServices.Controls

Namespace AdvancedExecuteProcessTask.UI
Public Class AdvancedExecuteProcessForm
    Inherits ZENMEFEN.TaskFactory.BaseForm

    Private mTaskHost As TaskHost
    Private mConnections As Connections
    Private mServiceProvider As IServiceProvider
    Private mConnectionString As String = String.Empty
    Private mConnectionService As IDtsConnectionService
    Private dtsContainer As DtsContainer
    Private vars As Variables
    Private mDtsVariableService As IDtsVariableService
    Private parentWindow As System.Windows.Forms.IWin32Window
    ''' <summary>
    ''' The one list of steps that the whole form works on. LoadPackageProperties binds this same
    ''' instance to the grid, so adding to it or removing from it and then calling RefreshData
    ''' changes the grid. The helper functions read it back by casting GridControl1.DataSource.
    ''' </summary>
    Private mProcessSteps As List(Of ProcessStep) = New List(Of ProcessStep)

    ''' <summary>
    ''' The getter always returns the same fixed key and the setter throws away whatever it is
    ''' given, so the base form always sees that key.
    ''' </summary>
    Protected Overrides Property HelpLinkURL() As String
        Get
            Return "taskfactory-help-advancedexecuteprocess"
        End Get
        Set(ByVal value As String)
            'Do nothing
        End Set
    End Property

    Public Sub New(ByVal taskHost As TaskHost, ByVal connections As Connections, ByVal serviceProvider As IServiceProvider, ByVal connectionService As IDtsConnectionService, ByVal variableService As IDtsVariableService)
        ' The skin is set before InitializeComponent creates the controls. A failure while setting
        ' it is caught and ignored, so a theming problem never stops the dialog from being built.
        Try
            DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Black"
            DevExpress.Skins.SkinManager.EnableFormSkins()
            DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()
        Catch ex As Exception
        End Try
        InitializeComponent()

        ' Only stores what the designer passes in. The task host saved here is the one that every
        ' later read and save uses.
        Try
            CommonToolbar1.BackColor = Color.Transparent
            IsFreeTask = False

            mTaskHost = taskHost
            mConnections = connections
            mServiceProvider = serviceProvider
            mConnectionService = connectionService
            mDtsVariableService = variableService
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
        End Try

    End Sub

    Private Sub AdvancedExecuteProcessForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Try
            ' The steps are loaded before the header text and icon are set. If the load throws,
            ' the Catch shows the error and the header is left as the designer made it.
            LoadPackageProperties()

            TaskNameLabel.Text = "Advanced Execute Process Task"
            TaskDescriptionLabel.Text = "Configure the properties below to execute command line processes"

            IconPictureBox.Image = CType(My.Resources.ResourceManager.GetObject("AdvancedExecuteProcess50x50"), Image)

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
        End Try
    End Sub

    Private Sub LoadPackageProperties()
        ' Deserializes only when the property exists and is not empty. Otherwise mProcessSteps
        ' keeps its starting empty list, so the grid always gets a list and never Nothing.
        If SharedMethods.GetProperty(mTaskHost, "ProcessSteps") IsNot Nothing AndAlso SharedMethods.GetProperty(mTaskHost, "ProcessSteps").ToString.Length > 0 Then
            mProcessSteps = SharedMethods.DeserializeListObject(Of ProcessStep)(SharedMethods.GetProperty(mTaskHost, "ProcessSteps").ToString)
        End If

        ' The checkbox keeps its designer default unless a non-empty value has been stored.
        If SharedMethods.GetProperty(mTaskHost, "FailTaskIfStepUnsuccessful") IsNot Nothing AndAlso SharedMethods.GetProperty(mTaskHost, "FailTaskIfStepUnsuccessful").ToString.Length > 0 Then
            FailTaskCheckbox.Checked = SharedMethods.GetBoolProperty(mTaskHost, "FailTaskIfStepUnsuccessful")
        End If

        GridControl1.DataSource = mProcessSteps

    End Sub

    ''' <summary>
    ''' Gives the StepOrder for a new step: the highest existing order plus one. Because the count
    ''' starts at 0, an empty list gives 1, and orders 1, 2 and 4 give 5. Zero or negative orders
    ''' never raise the result.
    ''' </summary>
    Private Function GetMaxStepFromProcessSteps() As Integer
        Dim lastStep As Integer = 0
        For Each step1 As ProcessStep In mProcessSteps
            If step1.StepOrder > lastStep Then lastStep = step1.StepOrder
        Next
        Return lastStep + 1
    End Function

    Private Sub SaveButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SaveButton.Click
        Try
            ' This writes the steps and the flag even when the list is empty, so deleting every
            ' step is saved too.
            If mProcessSteps IsNot Nothing Then
                ' The list is written as one serialized string property. LoadPackageProperties
                ' reads that property back through DeserializeListObject.
                Dim procStepSerialized As String = SharedMethods.SerializeListObject(Of ProcessStep)(mProcessSteps)
                SharedMethods.SetValue(mTaskHost, "ProcessSteps", procStepSerialized)
                SharedMethods.SetValue(mTaskHost, "FailTaskIfStepUnsuccessful", FailTaskCheckbox.Checked)

            End If
            ' DialogResult is set only after both writes succeed. If one of them throws, the Catch
            ' shows the error and the dialog stays open.
            Me.DialogResult = Windows.Forms.DialogResult.OK
        Catch ex As Exception
            MessageHandler.ShowErrorMessage("An error occurred while trying to save the component." & ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    Private Sub RepositoryItemButtonEdit1_ButtonClick(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles RepositoryItemButtonEdit1.ButtonClick
        Try
            ' Works on the first selected row, not necessarily the row whose button was pressed.
            ' If no row is selected, the indexing throws and the Catch below reports it.
            Dim step1 As ProcessStep = CType(GridView1.GetRow(GridView1.GetSelectedRows()(0)), ProcessStep)

            Dim buttonIndex As Integer = CType(sender, ButtonEdit).Properties.Buttons.IndexOf(e.Button)
            ' Button 0 of the in-row editor opens the step for editing. Every other button is told
            ' apart by its Tag: "Up" moves the step up and any other tag moves it down.
            Select Case buttonIndex
                Case 0
                    EditStep(step1)
                Case Else
                    If e.Button.Tag.ToString = "Up" Then
                        MoveStepUp(step1)
                    Else
                        MoveDownStep(step1)
                    End If
            End Select
        Catch ex As Exception
            MessageHandler.ShowErrorMessage("An error occurred while trying to edit the step." & ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    Private Sub MoveStepUp(ByVal pStep As ProcessStep)
        Try
            Dim stepOrder As Integer = pStep.StepOrder
            ' GetMinStepOrder starts from 1, so this check only stops the move when some step has
            ' an order of 1 or lower. In any other case, a step with no lower neighbour is stopped
            ' by the Nothing check below.
            If stepOrder = GetMinStepOrder() Then Exit Sub
            Dim previousStep As ProcessStep = GetPreviousRowInStepOrder(stepOrder)
            If previousStep Is Nothing Then Exit Sub

            ' Swaps the two order numbers instead of setting them to the current order minus one,
            ' so gaps left by deleted steps are handled. With orders 1 and 3, moving the 3 up
            ' gives it 1 and gives the other step 3.
            pStep.StepOrder = previousStep.StepOrder
            previousStep.StepOrder = stepOrder

            GridView1.RefreshData()
        Catch ex As Exception
            MessageHandler.ShowErrorMessage("An error occurred while moving the step up:" & ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    Private Sub MoveDownStep(ByVal pStep As ProcessStep)
        Try
            Dim stepOrder As Integer = pStep.StepOrder
            ' The same as MoveStepUp, mirrored: the step at the highest order stays put, and
            ' otherwise its order is swapped with the nearest higher one.
            If stepOrder = GetMaxStepOrder() Then Exit Sub
            Dim nextStep As ProcessStep = GetNextRowInStepOrder(stepOrder)
            If nextStep Is Nothing Then Exit Sub

            pStep.StepOrder = nextStep.StepOrder
            nextStep.StepOrder = stepOrder

            GridView1.RefreshData()
        Catch ex As Exception
            MessageHandler.ShowErrorMessage("An error occurred while moving down the step:" & ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    Private Sub EditStep(ByVal pStep As ProcessStep)
        ' Opens the step dialog filled from this step. The Using block disposes the dialog after
        ' its values have been copied back.
        Using frm As New ZENMEFEN.TaskFactory.AddNewStep(pStep, CType(mTaskHost, DtsContainer).Variables, dtsContainer, mDtsVariableService, mServiceProvider)
        ' On OK the values are written onto the same ProcessStep object, so the grid row changes
        ' in place. A non-numeric timeout or exit code makes CInt throw, and the caller's Catch
        ' reports it.
        If frm.ShowDialog() = Windows.Forms.DialogResult.OK Then
            pStep.StepName = frm.StepName
            pStep.StepCommand = frm.StepCommand
            pStep.StepDescription = frm.StepDescription
            pStep.WindowStyle = CType(CInt(frm.WindowStyleLookupEdit.EditValue), System.Diagnostics.ProcessWindowStyle)
            pStep.CommandTimeout = CInt(frm.TimeoutTextbox.Text)
            pStep.SuccessExitCode = CInt(frm.ExitCodeTextbox.Text)

            ' Choosing the SelectNewVariable entry means no variable, so the stored name is
            ' cleared to an empty string.
            If frm.StandardOutputVariableCombobox.SelectedItem.ToString <> SelectNewVariable Then
                pStep.StandardOutputVariable = CType(frm.StandardOutputVariableCombobox.SelectedItem, String)
            Else
                pStep.StandardOutputVariable = String.Empty
            End If
            If frm.ErrorOutputVariableComboBox.SelectedItem.ToString <> SelectNewVariable Then
                pStep.ErrorOutputVariable = frm.ErrorOutputVariableComboBox.SelectedItem.ToString
            Else
                pStep.ErrorOutputVariable = String.Empty
            End If

            ' Setting this text fires StepDescriptionTextbox_TextChanged, which writes the text
            ' onto the row that has focus in the grid.
            StepDescriptionTextbox.Text = pStep.StepDescription

            GridView1.RefreshData()
        End If
        End Using
    End Sub

    ''' <summary>
    ''' Reads the grid's bound list when no list is passed. Starting from 0, it gives 0 for an empty
    ''' list, and any failure also gives 0.
    ''' </summary>
    Private Function GetMaxStepOrder(Optional ByVal rows As List(Of ProcessStep) = Nothing) As Integer
        Try
            If rows Is Nothing Then rows = CType(GridControl1.DataSource, List(Of ProcessStep))
            Dim maxStep As Integer = 0
            For Each gStep As ProcessStep In rows
                If gStep.StepOrder > maxStep Then maxStep = gStep.StepOrder
            Next
            Return maxStep
        Catch ex As Exception
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Starts from 1, so the result is never above 1. With orders 2 and 3 it still returns 1.
    ''' </summary>
    Private Function GetMinStepOrder() As Integer
        Try
            Dim rows As List(Of ProcessStep) = CType(GridControl1.DataSource, List(Of ProcessStep))
            Dim minStep As Integer = 1
            For Each gStep As ProcessStep In rows
                If gStep.StepOrder < minStep Then minStep = gStep.StepOrder
            Next
            Return minStep
        Catch ex As Exception
        End Try
        Return 1
    End Function

    ''' <summary>
    ''' Finds the step with the smallest order that is still above currentOrder. With orders 1, 3
    ''' and 5 and currentOrder 1, it returns the step at 3. Because the test uses &lt;=, a tie goes
    ''' to the last matching step in the list. It returns Nothing when no order is higher.
    ''' </summary>
    Private Function GetNextRowInStepOrder(ByVal currentOrder As Integer) As ProcessStep
        Dim rows As List(Of ProcessStep) = CType(GridControl1.DataSource, List(Of ProcessStep))
        Dim lowestStep As ProcessStep = Nothing
        Dim lowStep As Integer = Integer.MaxValue

        For Each gStep As ProcessStep In rows
            If gStep.StepOrder > currentOrder _
                AndAlso gStep.StepOrder <= lowStep Then
                lowStep = gStep.StepOrder
                lowestStep = gStep
            End If
        Next
        Return lowestStep
    End Function

    ''' <summary>
    ''' The mirror of GetNextRowInStepOrder: finds the highest order that is still below
    ''' currentOrder, with ties also going to the last match in the list, and returns Nothing when
    ''' no order is lower.
    ''' </summary>
    Private Function GetPreviousRowInStepOrder(ByVal currentOrder As Integer) As ProcessStep
        Dim rows As List(Of ProcessStep) = CType(GridControl1.DataSource, List(Of ProcessStep))
        Dim previousStep As ProcessStep = Nothing
        Dim highStep As Integer = Integer.MinValue

        For Each gStep As ProcessStep In rows
            If gStep.StepOrder < currentOrder _
                AndAlso gStep.StepOrder >= highStep Then
                highStep = gStep.StepOrder
                previousStep = gStep
            End If
        Next
        Return previousStep
    End Function

    Private Sub GridView1_FocusedRowChanged(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs) Handles GridView1.FocusedRowChanged
        Try
            ' Shows the focused step's description. When no step row has focus, reading its
            ' property fails and the empty Catch leaves the textbox as it was.
            Dim step1 As ProcessStep = CType(GridView1.GetRow(e.FocusedRowHandle), ProcessStep)
            StepDescriptionTextbox.Text = step1.StepDescription
        Catch ex As Exception

        End Try
    End Sub

    Private Sub StepDescriptionTextbox_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles StepDescriptionTextbox.TextChanged
        Try
            ' Keeps the focused step's description in step with the textbox as the user types.
            ' When FocusedRowChanged sets the text, this writes the same value back, which changes
            ' nothing.
            CType(GridView1.GetRow(GridView1.FocusedRowHandle), ProcessStep).StepDescription = StepDescriptionTextbox.Text
        Catch ex As Exception

        End Try

    End Sub

    Private Sub ExpressionsButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExpressionsButton.Click
        Try
            ' Opens the shared expressions editor on the task host. Any error is shown to the user
            ' rather than thrown.
            ShowExpressionsWindow(mTaskHost)
        Catch ex As Exception
            MessageHandler.ShowErrorMessage("An error occurred while trying to show the expressions window. " & ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    Private Sub CommonToolbar1_OnNewClick(ByVal sender As Object, ByVal e As EventArgs) Handles CommonToolbar1.OnNewClick
        Try
            'Add new row.
            Dim frm As New ZENMEFEN.TaskFactory.AddNewStep(CType(mTaskHost, DtsContainer).Variables, dtsContainer, mDtsVariableService, mServiceProvider)
            If frm.ShowDialog() = Windows.Forms.DialogResult.OK Then
                ' The new step goes after every existing one, whatever the order of the grid rows.
                Dim newStepOrder As Integer = GetMaxStepFromProcessSteps()
                Dim step1 As ProcessStep = New ProcessStep() With _
                    {.StepCommand = frm.StepCommand, .StepName = frm.StepName, .StepOrder = newStepOrder, _
                    .StepDescription = frm.StepDescription, .CommandTimeout = CInt(frm.TimeoutTextbox.Text), _
                    .SuccessExitCode = CInt(frm.ExitCodeTextbox.Text), .WindowStyle = CType(CInt(frm.WindowStyleLookupEdit.EditValue), System.Diagnostics.ProcessWindowStyle)}

                ' When the SelectNewVariable entry is chosen, the output variable properties are
                ' simply not set on the new step.
                If frm.StandardOutputVariableCombobox.SelectedItem.ToString <> SelectNewVariable Then
                    step1.StandardOutputVariable = frm.StandardOutputVariableCombobox.SelectedItem.ToString
                End If
                If frm.ErrorOutputVariableComboBox.SelectedItem.ToString <> SelectNewVariable Then
                    step1.ErrorOutputVariable = frm.ErrorOutputVariableComboBox.SelectedItem.ToString
                End If
                ' Adding to mProcessSteps is enough for the grid to show the row, because it is
                ' the grid's bound list.
                mProcessSteps.Add(step1)

                GridView1.RefreshData()
            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage("An error occurred while trying to add a new row. " & ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    Private Sub CommonToolbar1_OnEditClick(ByVal sender As Object, ByVal e As EventArgs) Handles CommonToolbar1.OnEditClick
        Try
            ' Edit, Delete and the move commands do nothing when no row is selected, and each acts
            ' only on the first selected row.
            If GridView1.SelectedRowsCount = 0 Then Exit Sub

            Dim step1 As ProcessStep = CType(GridView1.GetRow(GridView1.GetSelectedRows()(0)), ProcessStep)
            EditStep(step1)
        Catch ex As Exception
            MessageHandler.ShowMessage("An error occurred while trying to edit this step: " & ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        End Try
    End Sub

    Private Sub CommonToolbar1_OnDeleteClick(ByVal sender As Object, ByVal e As EventArgs) Handles CommonToolbar1.OnDeleteClick
        Try
            If GridView1.SelectedRowsCount = 0 Then Exit Sub
            Dim step1 As ProcessStep = CType(GridView1.GetRow(GridView1.GetSelectedRows()(0)), ProcessStep)
            If System.Windows.Forms.MessageBox.Show("Are you sure you want to delete this step?", "Delete Step?", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                ' Removes the step by reference and does not renumber the others, so orders 1, 2
                ' and 3 become 1 and 3 after deleting 2. The move methods still work, because they
                ' look for the nearest order rather than the order plus or minus one.
                mProcessSteps.Remove(step1)
                GridView1.RefreshData()
            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage("An error occurred while trying to delete the step." & ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    Private Sub CommonToolbar1_OnMoveUpClick(ByVal sender As Object, ByVal e As EventArgs) Handles CommonToolbar1.OnMoveUpClick
        Try
            If GridView1.SelectedRowsCount = 0 Then Exit Sub
            Dim step1 As ProcessStep = CType(GridView1.GetRow(GridView1.GetSelectedRows()(0)), ProcessStep)
            ' Uses the same swap logic as the up button inside the row.
            MoveStepUp(step1)
        Catch ex As Exception
            MessageHandler.ShowMessage("An error occurred while trying to move this step up: " & ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        End Try
    End Sub

    Private Sub CommonToolbar1_OnMoveDownClick(ByVal sender As Object, ByVal e As EventArgs) Handles CommonToolbar1.OnMoveDownClick
        Try
            If GridView1.SelectedRowsCount = 0 Then Exit Sub
            Dim step1 As ProcessStep = CType(GridView1.GetRow(GridView1.GetSelectedRows()(0)), ProcessStep)
            ' Uses the same swap logic as the down button inside the row.
            MoveDownStep(step1)
        Catch ex As Exception
            MessageHandler.ShowMessage("An error occurred while trying to move this step down: " & ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        End Try
    End Sub

End Class
End Namespace
