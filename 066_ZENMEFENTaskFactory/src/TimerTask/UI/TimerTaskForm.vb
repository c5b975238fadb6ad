' A design-time dialog for a pause task that lets the user pick one of three ways to wait: a
' duration counted from the start time of a chosen object, an exact date and time, or a DateTime
' variable. The constructor stores the services and fills the pick lists, Load copies the task's
' saved properties into the controls, and the radio-button handlers keep only the chosen mode's
' controls enabled. OK validates the controls and then writes back only the chosen mode's
' properties plus TimerOption. The task host is the shared state: it is read when the form loads
' and written when OK succeeds.
Option Explicit On
Option Strict On
Option Infer Off

Imports Op = ZENMEFEN.TaskFactory.Enums.TimerType
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Runtime.Design

Namespace TimerTask.UI
Public Class TimerTaskForm


    ''' <summary>
    ''' Holds the timer settings as named properties, and its Variables collection supplies the
    ''' DateTime variables offered in the variable list.
    ''' </summary>
    Private _taskHost As TaskHost
    Private _connections As Connections
    Private _serviceProvider As IServiceProvider
    Private variableName As String = String.Empty
    Private _connectionService As IDtsConnectionService
    ''' <summary>
    ''' Same object as _taskHost, passed as the container when the user creates a new variable from
    ''' the list.
    ''' </summary>
    Private pkg As DtsContainer
    Private Variables As Variables
    Private _variableService As IDtsVariableService
    Private Owner As IWin32Window

    Public Sub New(ByVal taskHost As TaskHost, ByVal connections As Connections, ByVal serviceProvider As IServiceProvider, ByVal connectionService As IDtsConnectionService, ByVal variableService As IDtsVariableService)

        ShowLoading("DevExpress.XtraBars", "")

        ' Skin setup failures are swallowed so a styling problem never stops the dialog from
        ' opening.
        Try
            DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Black"
            DevExpress.Skins.SkinManager.EnableFormSkins()
            DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()
        Catch ex As Exception
        End Try

        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Try
            IsFreeTask = True
            Me._taskHost = taskHost
            Me.pkg = taskHost
            Me._connections = connections
            Me._serviceProvider = serviceProvider
            Me._connectionService = connectionService
            Me._variableService = variableService
            ' Must run after the fields above are set, because it reads _taskHost.Variables; an
            ' error here is shown but the constructor still finishes and hides the loading
            ' indicator.
            PopulateForm()
        Catch ex As Exception
            ZENMEFEN.TaskFactory.MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
        End Try

        HideLoading()

    End Sub

    Private Sub TimerTaskForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' Runs on Load, after PopulateForm has filled both lists, so the saved TimerFrom value
            ' and variable name can match items that already exist.
            PopulateFormWithPropertyValues()
            Me.TaskNameLabel.Text = "Timer Task"
            Me.TaskDescriptionLabel.Text = "Configure the properties below to pause the processing of the package."
            Me.IconPictureBox.Image = CType(My.Resources.ResourceManager.GetObject("Timer"), Image)
        Catch ex As Exception
            ZENMEFEN.TaskFactory.MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub


    ''' <summary>
    ''' The list ends up as index 0 = SelectNewVariable, index 1 = CreateNewVariable, then the
    ''' DateTime variables; selecting index 0 leaves the placeholder in place, which ValidateForm
    ''' rejects in variable mode.
    ''' </summary>
    Private Sub PopulateForm()
        CreateDateTimeComboBox()
        DateTimeVariableComboBox.Properties.Items.Add(SelectNewVariable)
        DateTimeVariableComboBox.Properties.Items.Add(CreateNewVariable)
        LoadVariablesIntoComboBox(DateTimeVariableComboBox, String.Empty, _taskHost.Variables, TypeCode.DateTime, True)
        DateTimeVariableComboBox.SelectedIndex = 0
    End Sub

    Private Sub CreateDateTimeComboBox()

        ' The DataSource check makes the build happen once, so a second call cannot add duplicate
        ' columns.
        If TimerFromComboBox.Properties.DataSource Is Nothing Then
            Dim source As New List(Of ListItem)
            Dim count2 As Int32 = 0
            For Each value As Object In System.Enum.GetValues(GetType(Enums.TimerFromEnum))
                ' Each enum member becomes a row whose Value is the boxed enum value and whose
                ' Text is its name with underscores turned into spaces, so a member named A_B
                ' shows as "A B".
                source.Add(New ListItem With {.Value = value, .Text = System.Enum.GetName(GetType(Enums.TimerFromEnum), value).Replace("_", " ")})
                count2 += 1
            Next

            ' Column 0 holds the value and is hidden, and column 1 shows the text;
            ' SetPropertiesToFormValues reads the selection back through column 0.
            TimerFromComboBox.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Value"))
            TimerFromComboBox.Properties.Columns(0).Visible = False
            TimerFromComboBox.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Text"))
            TimerFromComboBox.Properties.Columns(1).Caption = "Select Object"

            TimerFromComboBox.Properties.DisplayMember = "Text"
            TimerFromComboBox.Properties.ValueMember = "Value"
            TimerFromComboBox.Properties.SortColumnIndex = 1
            ' Shows one row per enum member, so the whole list fits without scrolling.
            TimerFromComboBox.Properties.DropDownRows = count2

            TimerFromComboBox.Properties.DataSource = source

        End If

    End Sub

    Private Sub PopulateFormWithPropertyValues()

        ' Every property is applied only when it is non-null and its text is non-empty, so unset
        ' properties keep the control defaults. All modes are loaded whatever TimerOption says, so
        ' switching radio buttons shows the previously saved values.
        If SharedMethods.GetProperty(_taskHost, "TimerDays") IsNot Nothing Then
            If SharedMethods.GetProperty(_taskHost, "TimerDays").ToString.Length > 0 Then
                Me.DaysUD.Value = Convert.ToInt16(SharedMethods.GetProperty(_taskHost, "TimerDays"))
            End If
        End If

        If SharedMethods.GetProperty(_taskHost, "TimerHours") IsNot Nothing Then
            If SharedMethods.GetProperty(_taskHost, "TimerHours").ToString.Length > 0 Then
                Me.HoursUD.Value = Convert.ToInt16(SharedMethods.GetProperty(_taskHost, "TimerHours"))
            End If
        End If

        If SharedMethods.GetProperty(_taskHost, "TimerMinutes") IsNot Nothing Then
            If SharedMethods.GetProperty(_taskHost, "TimerMinutes").ToString.Length > 0 Then
                Me.MinutesUD.Value = Convert.ToInt16(SharedMethods.GetProperty(_taskHost, "TimerMinutes"))
            End If
        End If

        If SharedMethods.GetProperty(_taskHost, "TimerSeconds") IsNot Nothing Then
            If SharedMethods.GetProperty(_taskHost, "TimerSeconds").ToString.Length > 0 Then
                Me.SecondsUD.Value = Convert.ToInt16(SharedMethods.GetProperty(_taskHost, "TimerSeconds"))
            End If
        End If

        If SharedMethods.GetProperty(_taskHost, "TimerFrom") IsNot Nothing Then
            If SharedMethods.GetProperty(_taskHost, "TimerFrom").ToString.Length > 0 Then
                ' The stored number is cast back to TimerFromEnum so it equals the enum values
                ' used as ValueMember; a plain integer would match no row.
                Me.TimerFromComboBox.EditValue = CType(CInt(SharedMethods.GetProperty(_taskHost, "TimerFrom")), Enums.TimerFromEnum)
            End If
        End If

        If SharedMethods.GetProperty(_taskHost, "TimerDateTime") IsNot Nothing Then
            If SharedMethods.GetProperty(_taskHost, "TimerDateTime").ToString.Length > 0 Then
                ' The same stored value fills both editors: the date editor shows its date and the
                ' time editor its time of day.
                Me.ExactDateEdit.DateTime = Convert.ToDateTime(SharedMethods.GetProperty(_taskHost, "TimerDateTime"))
                Me.ExactTimeEdit.Time = Convert.ToDateTime(SharedMethods.GetProperty(_taskHost, "TimerDateTime"))
            End If
        End If

        If SharedMethods.GetProperty(_taskHost, "TimerVariable") IsNot Nothing Then
            If SharedMethods.GetProperty(_taskHost, "TimerVariable").ToString.Length > 0 Then
                Me.DateTimeVariableComboBox.SelectedItem = SharedMethods.GetProperty(_taskHost, "TimerVariable")
            End If
        End If

        If SharedMethods.GetProperty(_taskHost, "TimerOption") IsNot Nothing Then
            If SharedMethods.GetProperty(_taskHost, "TimerOption").ToString.Length > 0 Then
                ' A saved option selects its radio button and returns early; with no saved option
                ' the code below falls back to PauseFor.
                Dim opt As Enums.TimerType = CType(CInt(SharedMethods.GetProperty(_taskHost, "TimerOption")), Enums.TimerType)
                SetRadioButtonOnForm(opt)
                EnableAndDisableFormControls()
                Exit Sub
            End If
        End If

        SetRadioButtonOnForm(Enums.TimerType.PauseFor)
        EnableAndDisableFormControls()

    End Sub

    Private Sub SetPropertiesToFormValues()

        ' Only the checked mode's properties are written, and properties of the other modes keep
        ' whatever they held before.
        If PauseForRB.Checked Then
            SharedMethods.SetValue(_taskHost, "TimerDays", Convert.ToInt16(DaysUD.Value))
            SharedMethods.SetValue(_taskHost, "TimerHours", Convert.ToInt16(HoursUD.Value))
            SharedMethods.SetValue(_taskHost, "TimerMinutes", Convert.ToInt16(MinutesUD.Value))
            SharedMethods.SetValue(_taskHost, "TimerSeconds", Convert.ToInt16(SecondsUD.Value))
            ' GetColumnValue on the hidden column 0 returns the enum value of the selected row,
            ' not its display text.
            SharedMethods.SetValue(_taskHost, "TimerFrom", TimerFromComboBox.GetColumnValue(TimerFromComboBox.Properties.Columns(0)))
            SharedMethods.SetValue(_taskHost, "TimerOption", Op.PauseFor)

        ElseIf ExactDateRB.Checked Then
            ' Sortable text ("s"), so a server with another culture reads the same date and time.
            Dim dateAndTime As String = Me.ExactDateEdit.DateTime.Date.Add(ExactTimeEdit.Time.TimeOfDay).ToString("s")
            SharedMethods.SetValue(_taskHost, "TimerDateTime", dateAndTime)
            SharedMethods.SetValue(_taskHost, "TimerOption", Op.ExactDateTime)

        ElseIf VariableRB.Checked Then
            ' Stores the selected list item, the variable's name, which
            ' PopulateFormWithPropertyValues later matches against the list items by SelectedItem.
            SharedMethods.SetValue(_taskHost, "TimerVariable", Me.DateTimeVariableComboBox.SelectedItem)
            SharedMethods.SetValue(_taskHost, "TimerOption", Op.DateTimeVariable)
        End If

    End Sub

    ''' <summary>
    ''' Collects every problem as one line of text; an empty string means the form is valid.
    ''' </summary>
    Private Function ValidateForm() As String

        Dim sb As String = String.Empty

        If PauseForRB.Checked Then
            ' The nesting reports an error only when all four parts are zero or less; for example
            ' 0 days, 0 hours, 0 minutes and 30 seconds passes.
            If DaysUD.Value <= 0 Then
                If HoursUD.Value <= 0 Then
                    If MinutesUD.Value <= 0 Then
                        If SecondsUD.Value <= 0 Then
                            sb &= "Please enter a value greater than zero for days, hours, minutes or seconds." & Environment.NewLine
                        End If
                    End If
                End If
            End If
        End If

        ' An EditValue of zero counts as no object selected, and so does an empty selection, since
        ' converting Nothing with Convert.ToInt16 gives 0.
        If PauseForRB.Checked And Convert.ToInt16(Me.TimerFromComboBox.EditValue) = 0 Then
            sb &= "Please select the object whose start time will be used." & Environment.NewLine
        End If

        If ExactDateRB.Checked And Me.ExactDateEdit.EditValue Is Nothing Then
            sb &= "Please enter a date and time." & Environment.NewLine
        End If

        If VariableRB.Checked And Me.DateTimeVariableComboBox.SelectedItem.ToString = SelectNewVariable Then
            sb &= "Please select a variable." & Environment.NewLine
        End If

        Return sb

    End Function

    ''' <summary>
    ''' Each block sets all eight controls, so the checked radio button alone decides what is
    ''' enabled; with no button checked nothing changes.
    ''' </summary>
    Private Sub EnableAndDisableFormControls()
        If PauseForRB.Checked Then
            DaysUD.Enabled = True
            HoursUD.Enabled = True
            MinutesUD.Enabled = True
            SecondsUD.Enabled = True
            TimerFromComboBox.Enabled = True
            ExactDateEdit.Enabled = False
            ExactTimeEdit.Enabled = False
            DateTimeVariableComboBox.Enabled = False
        End If

        If ExactDateRB.Checked Then
            DaysUD.Enabled = False
            HoursUD.Enabled = False
            MinutesUD.Enabled = False
            SecondsUD.Enabled = False
            TimerFromComboBox.Enabled = False
            ExactDateEdit.Enabled = True
            ExactTimeEdit.Enabled = True
            DateTimeVariableComboBox.Enabled = False
        End If

        If VariableRB.Checked Then
            DaysUD.Enabled = False
            HoursUD.Enabled = False
            MinutesUD.Enabled = False
            SecondsUD.Enabled = False
            TimerFromComboBox.Enabled = False
            ExactDateEdit.Enabled = False
            ExactTimeEdit.Enabled = False
            DateTimeVariableComboBox.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Unchecks the other two buttons explicitly; a value matching none of the cases leaves all
    ''' three unchanged. Each change raises CheckedChanged, which refreshes the enabled controls.
    ''' </summary>
    Private Sub SetRadioButtonOnForm(ByVal timerType As Enums.TimerType)
        Select Case timerType
            Case Enums.TimerType.PauseFor
                Me.PauseForRB.Checked = True
                Me.ExactDateRB.Checked = False
                Me.VariableRB.Checked = False
            Case Enums.TimerType.ExactDateTime
                Me.PauseForRB.Checked = False
                Me.ExactDateRB.Checked = True
                Me.VariableRB.Checked = False
            Case Enums.TimerType.DateTimeVariable
                Me.PauseForRB.Checked = False
                Me.ExactDateRB.Checked = False
                Me.VariableRB.Checked = True
        End Select

    End Sub

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click

        Try
            Dim validation As String = ValidateForm()

            ' On a validation failure the messages are shown and DialogResult is left unset, so
            ' the dialog stays open and nothing is written.
            If validation.Length > 0 Then
                ZENMEFEN.TaskFactory.MessageHandler.ShowMessage(validation, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            Else
                SetPropertiesToFormValues()
                ' DialogResult is set only after the properties are saved, so an exception while
                ' saving shows an error and keeps the dialog open.
                Me.DialogResult = Windows.Forms.DialogResult.OK
            End If

        Catch ex As Exception
            ZENMEFEN.TaskFactory.MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try

    End Sub

    Private Sub DateTimeVariableComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DateTimeVariableComboBox.SelectedIndexChanged

        Try
            If DateTimeVariableComboBox.SelectedItem Is Nothing Then
                Exit Sub
            End If

            ' Choosing the create entry fetches the variable service from the service provider
            ' again and prompts the user. A created variable causes the list to be reloaded with
            ' its name selected, and a cancel puts the list back on the placeholder.
            If DateTimeVariableComboBox.SelectedItem.ToString = CreateNewVariable Then
                _variableService = TryCast(_serviceProvider.GetService(GetType(IDtsVariableService)), IDtsVariableService)
                Dim v As Variable = _variableService.PromptAndCreateVariable(Owner, pkg)

                If v IsNot Nothing Then
                    LoadVariablesIntoComboBox(DateTimeVariableComboBox, v.Name, _taskHost.Variables, TypeCode.DateTime)
                Else
                    ' Setting index 0 raises this event again, but the placeholder is not
                    ' CreateNewVariable, so no second prompt opens.
                    DateTimeVariableComboBox.SelectedIndex = 0
                End If
            End If

        Catch ex As Exception
            ZENMEFEN.TaskFactory.MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try

    End Sub

    ''' <summary>
    ''' Each radio button raises the event when it is checked and when it is unchecked; the refresh
    ''' gives the same result however many times it runs.
    ''' </summary>
    Private Sub PauseForRB_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PauseForRB.CheckedChanged
        EnableAndDisableFormControls()
    End Sub

    Private Sub ExactDateRB_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExactDateRB.CheckedChanged
        EnableAndDisableFormControls()
    End Sub

    Private Sub VariableRB_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles VariableRB.CheckedChanged
        EnableAndDisableFormControls()
    End Sub

    Private Sub ExpressionsButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExpressionsButton.Click
        Try
            ' Passes the task host so the expression editor works on the task's own properties.
            ShowExpressionsWindow(_taskHost)
        Catch ex As Exception
            ZENMEFEN.TaskFactory.MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub


    ''' <summary>
    ''' The getter always returns the same fixed help key, and the setter discards any value
    ''' assigned to it.
    ''' </summary>
    Protected Overrides Property HelpLinkURL() As String
        Get
            Return "taskfactory-help-timertask"
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Private Sub TimerTaskForm_Shown(sender As Object, e As System.EventArgs) Handles Me.Shown
        ' Runs after the dialog is shown, so this fixed position overrides wherever the layout
        ' placed the icon.
        Me.IconPictureBox.Left = 440
    End Sub
End Class
End Namespace
