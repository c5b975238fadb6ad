' Edits the settings of a task that pauses package processing: it reads them from the task host's
' properties and writes them back. The constructor keeps the host and services and fills the
' timer-from and variable combo boxes. The Load event then restores saved values, checks the
' matching radio button and enables that option's controls. On OK the form validates, saves the
' properties of the checked option and sets DialogResult; every radio change routes through
' ToggleControls.
Imports System.Windows.Forms
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Runtime.Design
Imports System.Data.OleDb

Namespace TimerTask.UI
Public Class TimerTaskForm
    Inherits ZENMEFEN.TaskFactory.BaseForm

#Region "Variables"
    ''' <summary>
    ''' The task being configured: SharedMethods reads and writes its properties, its Variables fill
    ''' the variable combo, and new variables are created in it.
    ''' </summary>
    Private mTaskHost As TaskHost
    Private mConnections As Connections
    Private mServiceProvider As IServiceProvider
    Private mConnectionString As String = String.Empty
    Private mConnectionService As IDtsConnectionService
    ''' <summary>
    ''' Assigned from mTaskHost just before PromptAndCreateVariable, which takes it as the
    ''' container.
    ''' </summary>
    Private dtsContainer As DtsContainer
    Private vars As Variables
    Private mDtsVariableService As IDtsVariableService
    ''' <summary>
    ''' Passed as the owner window to PromptAndCreateVariable.
    ''' </summary>
    Private parentWindow As IWin32Window
#End Region

#Region "Constructor"
    Public Sub New(ByVal taskHost As TaskHost, ByVal connections As Connections, ByVal serviceProvider As IServiceProvider, ByVal connectionService As IDtsConnectionService, ByVal variableService As IDtsVariableService)

        ' HideLoading at the end always runs, because both Try blocks swallow their exceptions.
        ZENMEFEN.TaskFactory.BaseForm.ShowLoading("DevExpress.XtraBars", "")

        Try
            'Set the skin
            DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Black"

            ' Enables skinned form borders, then forces controls to repaint with the Black skin
            ' set above.
            DevExpress.Skins.SkinManager.EnableFormSkins()
            DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()

        Catch ex As Exception
            'This will fail if the user does not have a full version
            'of DevExpress, but will succeed if they have the Express version or a full version

        End Try

        ' Must run before InitializeControls, which fills controls that only exist after this
        ' call.
        Me.InitializeComponent()

        Try
            Me.IsFreeTask = True
            mTaskHost = taskHost
            mConnections = connections
            mServiceProvider = serviceProvider
            mConnectionService = connectionService
            mDtsVariableService = variableService
            ' Runs after mTaskHost is assigned, because loading the variable list reads
            ' mTaskHost.Variables.
            Me.InitializeControls()
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
        End Try

        ZENMEFEN.TaskFactory.BaseForm.HideLoading()

    End Sub
#End Region

#Region "Form Load"
    Private Sub TimerTaskForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Runs at Load, after the constructor filled both combo boxes, so saved TimerFrom and
            ' TimerVariable values can match existing items.
            Me.LoadPackageProperties()

            Me.TaskNameLabel.Text = "Timer Task"
            Me.TaskDescriptionLabel.Text = "Configure the properties below to pause the processing of the package."
            Me.IconPictureBox.Image = CType(My.Resources.ResourceManager.GetObject("Timer"), System.Drawing.Image)
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try

    End Sub
#End Region

#Region "Initialization Methods"
    Private Sub InitializeControls()

        Me.LoadTimerFromComboBox()

        ' The two fixed entries go first, so index 0 is the SelectNewVariable placeholder that
        ' ValidateForm treats as no selection.
        Me.DateTimeVariableComboBox.Properties.Items.Add(Me.SelectNewVariable)
        Me.DateTimeVariableComboBox.Properties.Items.Add(Me.CreateNewVariable)

        Me.LoadVariablesIntoComboBox(Me.DateTimeVariableComboBox, String.Empty, mTaskHost.Variables, TypeCode.DateTime, True)
        ' Selecting the placeholder raises SelectedIndexChanged, but the handler acts only on the
        ' CreateNewVariable entry, so nothing else happens.
        Me.DateTimeVariableComboBox.SelectedIndex = 0

    End Sub

    Private Sub LoadTimerFromComboBox()

        ' Guard so the lookup columns and data source are added once, even if this is called
        ' again.
        If Me.TimerFromComboBox.Properties.DataSource Is Nothing Then

            Dim items As New List(Of ListItem)
            Dim ctr As Integer = 0

            ' Each enum member becomes one ListItem whose Text is its name with underscores turned
            ' into spaces, e.g. a member A_B shows as "A B".
            For Each value As Object In [Enum].GetValues(GetType(Enums.TimerFromEnum))

                items.Add(New ListItem() With _
                            {.Value = value, _
                             .Text = [Enum].GetName(GetType(Enums.TimerFromEnum), value).Replace("_", " ")})
                ' Counts the items so DropDownRows shows them all without scrolling.
                ctr = ctr + 1

            Next

            ' The Value column is hidden but must exist: ValueMember points to it, so EditValue
            ' holds the enum value, and SaveTaskValues reads column 0 of the selected row.
            TimerFromComboBox.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Value"))
            TimerFromComboBox.Properties.Columns(0).Visible = False
            TimerFromComboBox.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Text"))
            TimerFromComboBox.Properties.Columns(1).Caption = "Select Object"
            TimerFromComboBox.Properties.DisplayMember = "Text"
            TimerFromComboBox.Properties.ValueMember = "Value"
            ' Sorts the drop-down by the visible Text column.
            TimerFromComboBox.Properties.SortColumnIndex = 1
            TimerFromComboBox.Properties.DropDownRows = ctr
            TimerFromComboBox.Properties.DataSource = items

        End If

    End Sub

    ''' <summary>
    ''' Each property is applied only when it exists and its text is non-empty, so missing ones keep
    ''' the designer defaults. A value Convert.ToInt16 cannot parse throws into Load's handler,
    ''' which skips every property after it.
    ''' </summary>
    Private Sub LoadPackageProperties()

        If SharedMethods.GetProperty(mTaskHost, "TimerDays") IsNot Nothing AndAlso _
            SharedMethods.GetProperty(mTaskHost, "TimerDays").ToString.Length > 0 Then
            Me.DaysUD.Value = Convert.ToInt16(SharedMethods.GetProperty(mTaskHost, "TimerDays"))
        End If

        If SharedMethods.GetProperty(mTaskHost, "TimerHours") IsNot Nothing AndAlso _
           SharedMethods.GetProperty(mTaskHost, "TimerHours").ToString.Length > 0 Then
            Me.HoursUD.Value = Convert.ToInt16(SharedMethods.GetProperty(mTaskHost, "TimerHours"))
        End If

        If SharedMethods.GetProperty(mTaskHost, "TimerMinutes") IsNot Nothing AndAlso _
            SharedMethods.GetProperty(mTaskHost, "TimerMinutes").ToString.Length > 0 Then
            Me.MinutesUD.Value = Convert.ToInt16(SharedMethods.GetProperty(mTaskHost, "TimerMinutes"))
        End If

        If SharedMethods.GetProperty(mTaskHost, "TimerSeconds") IsNot Nothing AndAlso _
            SharedMethods.GetProperty(mTaskHost, "TimerSeconds").ToString.Length > 0 Then
            Me.SecondsUD.Value = Convert.ToInt16(SharedMethods.GetProperty(mTaskHost, "TimerSeconds"))
        End If

        If SharedMethods.GetProperty(mTaskHost, "TimerFrom") IsNot Nothing AndAlso _
            SharedMethods.GetProperty(mTaskHost, "TimerFrom").ToString.Length > 0 Then
            ' The stored value is turned into Integer and then into the enum, so the lookup can
            ' match it against the Value column.
            Me.TimerFromComboBox.EditValue = CType(CType(SharedMethods.GetProperty(mTaskHost, "TimerFrom"), Integer), Enums.TimerFromEnum)
        End If

        If SharedMethods.GetProperty(mTaskHost, "TimerDateTime") IsNot Nothing AndAlso _
            SharedMethods.GetProperty(mTaskHost, "TimerDateTime").ToString.Length > 0 Then
            ' One stored value fills both editors; SaveTaskValues joins the date of the first with
            ' the time of day of the second.
            Me.ExactDateEdit.DateTime = Convert.ToDateTime(SharedMethods.GetProperty(mTaskHost, "TimerDateTime"))
            Me.ExactTimeEdit.Time = Convert.ToDateTime(SharedMethods.GetProperty(mTaskHost, "TimerDateTime"))
        End If

        If SharedMethods.GetProperty(mTaskHost, "TimerVariable") IsNot Nothing AndAlso _
            SharedMethods.GetProperty(mTaskHost, "TimerVariable").ToString.Length > 0 Then
            ' Selects the saved item; this only takes effect if the same item was loaded into the
            ' list by InitializeControls.
            Me.DateTimeVariableComboBox.SelectedItem = SharedMethods.GetProperty(mTaskHost, "TimerVariable")
        End If

        If SharedMethods.GetProperty(mTaskHost, "TimerOption") IsNot Nothing AndAlso _
            SharedMethods.GetProperty(mTaskHost, "TimerOption").ToString.Length > 0 Then
            Dim timerOption As Enums.TimerType = CType(CType(SharedMethods.GetProperty(mTaskHost, "TimerOption"), Integer), Enums.TimerType)
            Me.SelectOption(timerOption)
            ' Called directly because setting Checked on a button that is already checked raises
            ' no CheckedChanged, so the handlers would not sync the controls.
            Me.ToggleControls()
        Else
            ' With no saved option, the form starts in Pause_For mode.
            Me.SelectOption(Enums.TimerType.Pause_For)
            Me.ToggleControls()
        End If

    End Sub
#End Region

#Region "Save Task Values"
    ''' <summary>
    ''' Only the branch for the checked option writes its properties; properties of the other
    ''' options keep their previous values on the host. Every branch writes TimerOption.
    ''' </summary>
    Private Sub SaveTaskValues()

        If Me.PauseForRB.Checked Then
            Dim days As Int16 = Convert.ToInt16(Me.DaysUD.Value)
            Dim hours As Int16 = Convert.ToInt16(Me.HoursUD.Value)
            Dim minutes As Int16 = Convert.ToInt16(Me.MinutesUD.Value)
            Dim seconds As Int16 = Convert.ToInt16(Me.SecondsUD.Value)
            ' Reads column 0, the hidden Value column, of the current row, i.e. the enum value
            ' rather than its display text.
            Dim timerFrom As Object = Me.TimerFromComboBox.GetColumnValue(Me.TimerFromComboBox.Properties.Columns.Item(0))
            Dim timerOption As Enums.TimerType = Enums.TimerType.Pause_For
            SharedMethods.SetValue(mTaskHost, "TimerDays", days)
            SharedMethods.SetValue(mTaskHost, "TimerHours", hours)
            SharedMethods.SetValue(mTaskHost, "TimerMinutes", minutes)
            SharedMethods.SetValue(mTaskHost, "TimerSeconds", seconds)
            SharedMethods.SetValue(mTaskHost, "TimerFrom", timerFrom)
            SharedMethods.SetValue(mTaskHost, "TimerOption", timerOption)
        ElseIf Me.ExactDateRB.Checked Then
            'Combine the date and time into a string
            Dim dateTime As String = Me.ExactDateEdit.DateTime.Date.Add(Me.ExactTimeEdit.Time.TimeOfDay).ToString("s")
            Dim timerOption As Enums.TimerType = Enums.TimerType.Pause_Until_Exact_Date_Time
            ' Stored as sortable text ("s"), so a server with another culture reads the same
            ' date and time. The date comes from ExactDateEdit and the time of day from
            ' ExactTimeEdit; the time editor's own date part is dropped.
            SharedMethods.SetValue(mTaskHost, "TimerDateTime", dateTime)
            SharedMethods.SetValue(mTaskHost, "TimerOption", timerOption)
        ElseIf Me.VariableRB.Checked Then
            ' Stores the selected item itself, as shown in the combo box.
            Dim variable As Object = Me.DateTimeVariableComboBox.SelectedItem
            Dim timerOption As Enums.TimerType = Enums.TimerType.Pause_Until_Variable_Date_Time
            SharedMethods.SetValue(mTaskHost, "TimerVariable", variable)
            SharedMethods.SetValue(mTaskHost, "TimerOption", timerOption)
        End If

    End Sub
#End Region

#Region "Validation Methods"
    ''' <summary>
    ''' Returns one line per problem found; an empty string means the form is valid and
    ''' OKButton_Click may save.
    ''' </summary>
    Private Function ValidateForm() As String

        Dim msg As String = String.Empty

        ' Fails only when all four are zero, e.g. 0,0,0,0 is rejected while 0,0,1,0 passes.
        If Me.PauseForRB.Checked AndAlso _
            Me.DaysUD.Value <= 0 AndAlso _
            Me.HoursUD.Value <= 0 AndAlso _
            Me.MinutesUD.Value <= 0 AndAlso _
            Me.SecondsUD.Value <= 0 Then
            msg = msg & "Please enter a value greater than zero for days, hours, minutes or seconds." & _
                Environment.NewLine
        End If

        ' An enum value of 0, or no value at all, counts as not selected, since Convert.ToInt16 of
        ' Nothing gives 0.
        If Me.PauseForRB.Checked = True And _
            Convert.ToInt16(Me.TimerFromComboBox.EditValue) = 0 Then
            msg = msg & "Please select the object whose start time will be used." & _
                Environment.NewLine
        End If

        If Me.ExactDateRB.Checked = True And _
            Me.ExactDateEdit.EditValue Is Nothing Then
            msg = msg & "Please enter a date and time." & _
                Environment.NewLine
        End If

        ' The placeholder entry at index 0 counts as no variable chosen.
        If Me.VariableRB.Checked = True And _
            Me.DateTimeVariableComboBox.SelectedItem.ToString = Me.SelectNewVariable Then
            msg = msg & "Please select a variable." & _
                Environment.NewLine
        End If

        Return msg
    End Function
#End Region

#Region "UI Sync Methods"
    ''' <summary>
    ''' Three separate checks, one per radio button; if none is checked, no control's Enabled state
    ''' changes.
    ''' </summary>
    Private Sub ToggleControls()
        If Me.PauseForRB.Checked = True Then
            Me.DaysUD.Enabled = True
            Me.HoursUD.Enabled = True
            Me.MinutesUD.Enabled = True
            Me.SecondsUD.Enabled = True
            Me.TimerFromComboBox.Enabled = True
            Me.ExactDateEdit.Enabled = False
            Me.ExactTimeEdit.Enabled = False
            Me.DateTimeVariableComboBox.Enabled = False
        End If

        If Me.ExactDateRB.Checked = True Then
            Me.DaysUD.Enabled = False
            Me.HoursUD.Enabled = False
            Me.MinutesUD.Enabled = False
            Me.SecondsUD.Enabled = False
            Me.TimerFromComboBox.Enabled = False
            Me.ExactDateEdit.Enabled = True
            Me.ExactTimeEdit.Enabled = True
            Me.DateTimeVariableComboBox.Enabled = False
        End If

        If Me.VariableRB.Checked = True Then
            Me.DaysUD.Enabled = False
            Me.HoursUD.Enabled = False
            Me.MinutesUD.Enabled = False
            Me.SecondsUD.Enabled = False
            Me.TimerFromComboBox.Enabled = False
            Me.ExactDateEdit.Enabled = False
            Me.ExactTimeEdit.Enabled = False
            Me.DateTimeVariableComboBox.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Sets all three buttons explicitly; a value outside the three cases leaves them unchanged.
    ''' </summary>
    Private Sub SelectOption(ByVal rbOption As Enums.TimerType)

        Select Case rbOption
            Case Enums.TimerType.Pause_For
                Me.PauseForRB.Checked = True
                Me.ExactDateRB.Checked = False
                Me.VariableRB.Checked = False
            Case Enums.TimerType.Pause_Until_Exact_Date_Time
                Me.PauseForRB.Checked = False
                Me.ExactDateRB.Checked = True
                Me.VariableRB.Checked = False
            Case Enums.TimerType.Pause_Until_Variable_Date_Time
                Me.PauseForRB.Checked = False
                Me.ExactDateRB.Checked = False
                Me.VariableRB.Checked = True
        End Select
    End Sub
#End Region

#Region "OK Button"
    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click

        Try
            Dim message As String
            message = ValidateForm()

            ' Returning without setting DialogResult keeps the dialog open so the user can correct
            ' the entries.
            If message.Length > 0 Then
                MessageHandler.ShowMessage(message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                Return
            End If
            Me.SaveTaskValues()

            ' Reached only after a successful save; setting DialogResult closes the modal dialog.
            ' If SaveTaskValues throws, this is skipped and the form stays open.
            Me.DialogResult = Windows.Forms.DialogResult.OK
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try

    End Sub
#End Region

#Region "Selected Index Changed (Variables)"
    Private Sub DateTimeVariableComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DateTimeVariableComboBox.SelectedIndexChanged
        Try
            ' Guards against a change event raised while no item is selected.
            If Me.DateTimeVariableComboBox.SelectedItem Is Nothing Then Exit Sub
            If Me.DateTimeVariableComboBox.SelectedItem.ToString = Me.CreateNewVariable Then
                ' Fetches the variable service again from the service provider, replacing the one
                ' passed to the constructor.
                mDtsVariableService = TryCast(mServiceProvider.GetService(GetType(IDtsVariableService)), IDtsVariableService)
                Me.dtsContainer = mTaskHost
                Dim newVar As Variable = mDtsVariableService.PromptAndCreateVariable(Me.parentWindow, Me.dtsContainer)
                If newVar IsNot Nothing Then
                    ' Reloads the list, passing the new variable's name as the second argument.
                    Me.LoadVariablesIntoComboBox(Me.DateTimeVariableComboBox, newVar.Name, mTaskHost.Variables, TypeCode.DateTime)
                Else
                    ' When the prompt returns no variable, falls back to the placeholder; the
                    ' event this raises does nothing because the placeholder is not the create
                    ' entry.
                    Me.DateTimeVariableComboBox.SelectedIndex = 0
                End If
            End If

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

#End Region

#Region "Radio Buttons"
    ''' <summary>
    ''' Checking one button unchecks another, so ToggleControls may run twice per click; the result
    ''' depends only on the final Checked states.
    ''' </summary>
    Private Sub PauseForRB_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PauseForRB.CheckedChanged
        Me.ToggleControls()
    End Sub

    Private Sub ExactDateRB_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExactDateRB.CheckedChanged
        Me.ToggleControls()
    End Sub

    Private Sub VariableRB_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles VariableRB.CheckedChanged
        Me.ToggleControls()
    End Sub
#End Region

#Region "ShowExpressionsWindow"
    Private Sub ExpressionsButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExpressionsButton.Click
        Try
            ' Opens the expressions editor for this task's host.
            Me.ShowExpressionsWindow(Me.mTaskHost)
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' The setter discards its value; the getter always returns the same help key.
    ''' </summary>
    Protected Overrides Property HelpLinkURL() As String
        Set(ByVal value As String)

        End Set
        Get
            Return "taskfactory-help-timertask"
        End Get
    End Property
#End Region

#Region "Shown"
    Private Sub TimerTaskForm_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Set once the form is shown, so it overrides the icon's position from the designer
        ' layout.
        Me.IconPictureBox.Left = 440
    End Sub

#End Region

End Class
End Namespace
