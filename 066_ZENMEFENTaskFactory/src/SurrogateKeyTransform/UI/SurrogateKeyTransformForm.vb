' Provides the design-time editor for a surrogate key data flow component: it reads the
' component's custom properties into controls, checks the user's choices and writes them back
' through a design-time wrapper when Save is clicked. The constructor stores the package
' connections, variables, metadata and service provider, fills the variable and connection lists,
' then calls LoadMetaData, so the lists exist before stored values are selected in them. Seed and
' increment are each edited in a popup whose open, OK, cancel and close-up handlers share two
' cache fields and one cancelling flag. In database counter mode, both validation and the Create
' Table button open a connection through GetConnectionFromConnectionManager, which also checks the
' server's major version.
Imports System.ComponentModel
Imports System.Data.Common
Imports DevExpress.Skins
Imports DevExpress.LookAndFeel
Imports DevExpress.XtraEditors
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper

Namespace SurrogateKeyTransform.UI

Public Partial Class SurrogateKeyTransformForm

    ''' <summary>
    ''' Package connection managers from the constructor; the selected combobox text is looked up in
    ''' this collection when saving and when resolving SelectedConnectionManager.
    ''' </summary>
    Private _Connections As Connections = Nothing
    ''' <summary>
    ''' Variable set used to fill both variable comboboxes, and used again by ReloadScope to refill
    ''' a combobox after a new variable is created.
    ''' </summary>
    Private _Variables As Variables = Nothing
    ''' <summary>
    ''' Component metadata that LoadMetaData reads from and SaveButton_Click changes directly
    ''' (output column name, runtime connection collection).
    ''' </summary>
    Private _MetaData As IDTSComponentMetaData100 = Nothing
    ''' <summary>
    ''' Assigned only in SaveButton_Click from _MetaData.Instantiate; every custom property write in
    ''' the save goes through this wrapper.
    ''' </summary>
    Private _ManagedComponentWrapper As CManagedComponentWrapper = Nothing

    Private _DataTypes As DataTable = Nothing

    ''' <summary>
    ''' Designer service provider, queried for the variable service in ReloadScope and the
    ''' connection service in ConnectionManagerCombobox_SelectedIndexChanged.
    ''' </summary>
    Private _Provider As IServiceProvider

    ''' <summary>
    ''' Radio group value ("Text" or "Variable") captured when either popup opens, so a cancel
    ''' button can restore it; both QueryPopUp handlers write here, so it always holds the state of
    ''' the popup opened last.
    ''' </summary>
    Private _IncrementSourceCache As String = String.Empty
    ''' <summary>
    ''' Companion to _IncrementSourceCache: the typed text or selected variable name captured at
    ''' popup open, holding the seed value when the seed popup was the one opened last.
    ''' </summary>
    Private _IncrementVariableCache As String = String.Empty
    ''' <summary>
    ''' True only while a cancel button restores cached values and closes its popup, so both
    ''' QueryCloseUp handlers skip their checks and the close is not blocked.
    ''' </summary>
    Private _isCancellingIncrementPopup As Boolean = False

    ''' <summary>
    ''' Always returns True; any value assigned is discarded by the empty setter.
    ''' </summary>
    Protected Overrides Property IsFreeTask() As Boolean
        Get
            Return True
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    ''' <summary>
    ''' Returns a fixed help key; assignments are ignored.
    ''' </summary>
    Protected Overrides Property HelpLinkURL() As String
        Get
            Return "taskfactory-help-surrogatekey"
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    ''' <summary>
    ''' Skin setup runs before InitializeComponent, then the lists are filled with no preselection
    ''' (empty string) and LoadMetaData runs last; in database counter mode LoadMetaData refills the
    ''' connection list with the stored manager's ID so it becomes selected.
    ''' </summary>
    Public Sub New(ByVal connections As Connections, _
                   ByVal variables As Variables, _
                   ByVal metaData As IDTSComponentMetaData100, _
                   ByVal serviceProvider As IServiceProvider)

        MyBase.New()

        'FORCING BLACK SKIN
        Try
            ' Changes the global default look and feel; any exception from the three skin calls is
            ' swallowed so a skin problem never stops the dialog from opening.
            UserLookAndFeel.Default.SkinName = "Black"
            DevExpress.Skins.SkinManager.EnableFormSkins()
            LookAndFeelHelper.ForceDefaultLookAndFeelChanged()
        Catch ex As Exception

        End Try

        'This call is required by the designer.
        InitializeComponent()
        ' A failure while filling lists or loading metadata is shown in a message and the dialog
        ' still opens with whatever was loaded before the failing step.
        Try

            _Connections = connections
            _Variables = variables
            _MetaData = metaData

            _Provider = serviceProvider

            'LOAD ALL VARIABLES INTO VARIABLES COMBOBOX
            LoadVariablesIntoComboBox(_Variables, SeedVariableComboBox, GetIntTypeCodes(), String.Empty)
            ' Both comboboxes are filled from the same variable set, filtered by the type codes
            ' from GetIntTypeCodes, with nothing preselected.
            LoadVariablesIntoComboBox(_Variables, IncrementVariableCombobox, GetIntTypeCodes(), String.Empty)

            ' LOAD ALL DB CONNECTION MANAGERS
            LoadDBConnectionManagersIntoCombobox(ConnectionManagerCombobox, _Connections, String.Empty)


            'LOAD METADATA INTO FORM CONTROLS
            LoadMetaData()

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
        End Try

    End Sub

    ''' <summary>
    ''' Validation runs first and any returned text aborts the save with nothing written. Then
    ''' properties are written in order: key column name, execution mode, storage connection and
    ''' table (database mode) or seed source and seed (otherwise), increment, max value, cycle and
    ''' reset flags, and ReinitializeMetaData last. DialogResult becomes OK only when every step
    ''' succeeds; an exception shows an error and keeps the dialog open, with properties written
    ''' before the failure left in place.
    ''' </summary>
    Private Sub SaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveButton.Click
        Try

            Dim objValidationErrors As String
            objValidationErrors = ValidateFormFields()

            If objValidationErrors.Length > 0 Then
                MessageHandler.ShowMessage(objValidationErrors, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                Exit Sub
            End If

            ' Instantiate returns the design-time wrapper through which the component's custom
            ' properties are set.
            _ManagedComponentWrapper = _MetaData.Instantiate
            _ManagedComponentWrapper.SetComponentProperty("KeyColumnName", OutputColumnName.Text)
            ' Renames the first column of the first output to the same text stored in
            ' KeyColumnName, keeping the property and the output column in step.
            _MetaData.OutputCollection(0).OutputColumnCollection(0).Name = OutputColumnName.Text

            ' The radio group's value is cast to the execution mode enum before being stored.
            _ManagedComponentWrapper.SetComponentProperty("ExecutionMode", CType(CounterOptionRadioGroup.EditValue, TaskFactory.Enums.SurrogateKeyExecutionMode))

            ' In SaveCounterToDatabase mode only the storage connection and table are written
            ' here; seed source and seed are written only in the Else branch.
            If CType(CounterOptionRadioGroup.EditValue, Integer) = TaskFactory.Enums.SurrogateKeyExecutionMode.SaveCounterToDatabase Then
                '************* SETTING CONNECTION FOR COUNTER STORAGE **************
                    #Region "StorageConnectionName"
                ' The runtime connection entry is created on the first database-mode save only;
                ' later saves reuse it and just rebind its connection manager.
                If _MetaData.RuntimeConnectionCollection.Count = 0 Then
                    Dim connectionManager As IDTSRuntimeConnection100
                    connectionManager = _MetaData.RuntimeConnectionCollection.New
                    connectionManager.Name = "StorageConnectionName"
                    connectionManager.Description = "Connection for the storage counter"
                End If

                ' Looks up the manager by the selected item's text and binds it to the runtime
                ' connection named StorageConnectionName, the same name LoadMetaData passes to
                ' GetConnectionManagerID when reopening.
                SharedMethods.SaveConnectionManager(_Connections(ConnectionManagerCombobox.SelectedItem.ToString()), "StorageConnectionName", _MetaData)
                    #End Region

                '****************** SETTING COUNTER STORAGE TABLE *******************
                _ManagedComponentWrapper.SetComponentProperty("StorageTableName", TableTextbox.Text)
            Else
                ' Clear metadata connection manager
                If _MetaData.RuntimeConnectionCollection.Count > 0 Then
                    ' Leaving database mode removes every runtime connection, so a previously
                    ' bound storage connection does not remain on the component.
                    _MetaData.RuntimeConnectionCollection.RemoveAll
                End If

                ' The seed source is stored as the radio group's value, which the following branch
                ' and LoadMetaData compare against "Variable".
                _ManagedComponentWrapper.SetComponentProperty("KeySeedSource", SeedRadioGroup.EditValue)

                ' Variable mode stores the selected combobox item; Text mode stores the textbox
                ' text as typed, without trimming.
                If SeedRadioGroup.EditValue.ToString = "Variable" Then
                    _ManagedComponentWrapper.SetComponentProperty("KeySeed", SeedVariableComboBox.SelectedItem)
                Else
                    _ManagedComponentWrapper.SetComponentProperty("KeySeed", SeedTextbox.Text)
                End If
            End If

            '***************** SETTING OTHER SETTINGS *****************
            _ManagedComponentWrapper.SetComponentProperty("KeyIncrementSource", IncrementRadioGroup.EditValue)
            ' The increment is written in every mode, using the same Text/Variable branching as
            ' the seed.
            If IncrementRadioGroup.EditValue.ToString = "Variable" Then
                _ManagedComponentWrapper.SetComponentProperty("KeyIncrement", IncrementVariableCombobox.SelectedItem)
            Else
                _ManagedComponentWrapper.SetComponentProperty("KeyIncrement", IncrementTextbox.Text)
            End If
            ' The max value editor's value is passed as is; ValidateFormFields checks it for
            ' negatives only in database mode.
            _ManagedComponentWrapper.SetComponentProperty("MaxValue", MaxValueEdit.EditValue)
            _ManagedComponentWrapper.SetComponentProperty("CycleValue", CycleValueCheckbox.Checked)
            _ManagedComponentWrapper.SetComponentProperty("ResetSeedValueAfterRun", ResetSeedValueCheckbox.Checked)
            ' Called after all properties are set so the component rebuilds its metadata from the
            ' complete new configuration.
            _ManagedComponentWrapper.ReinitializeMetaData()
            Me.DialogResult = DialogResult.OK
        Catch ex As Exception
            ' Errors during the save are reported without an owner window and the dialog stays
            ' open.
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try

    End Sub

    ''' <summary>
    ''' Collects messages into one string, each ending in a newline; an empty string means the form
    ''' may be saved. Two checks return early: a missing counter option, and a missing connection
    ''' manager in database mode, because the later checks depend on them. ResetCounter mode checks
    ''' seed and increment only; any other mode checks connection manager, max value, table
    ''' existence and increment, but not the seed.
    ''' </summary>
    Private Function ValidateFormFields() As String

        Dim errorMessage As String = String.Empty

        'Output Column Name input validation
        If Me.OutputColumnName.Text.Trim.Length = 0 Then
            errorMessage += "Please enter the output column name." & Environment.NewLine
        End If

        ' With no counter option neither branch can be chosen, so validation stops here with the
        ' messages so far.
        If CounterOptionRadioGroup.EditValue Is Nothing Then
            errorMessage += "Please select the counter option for storage." & Environment.NewLine
            Return errorMessage
        Else

            ' SaveButton_Click writes seed settings whenever the mode is not
            ' SaveCounterToDatabase, and this branch is where the seed is checked.
            If CType(CounterOptionRadioGroup.EditValue, Integer) = TaskFactory.Enums.SurrogateKeyExecutionMode.ResetCounter Then

                ' SEED INPUT VALIDATION
                If SeedRadioGroup.EditValue.ToString = "Text" Then
                    ' Whitespace-only text counts as empty because of Trim.
                    If Me.SeedTextbox.Text.Trim.Length = 0 Then
                        errorMessage += "Please enter the seed." & Environment.NewLine
                    End If
                Else
                    ' Validate that a variable is selected
                    If SeedVariableComboBox.SelectedItem Is Nothing OrElse SeedVariableComboBox.SelectedItem.ToString = SelectNewVariable Then
                        ' Both an empty selection and the SelectNewVariable placeholder item count
                        ' as no variable chosen.
                        errorMessage += "Please select the seed variable." & Environment.NewLine
                    End If
                End If

                ' INCREMENT INPUT VALIDATION
                If IncrementRadioGroup.EditValue.ToString = "Text" Then
                    ' In this mode a negative increment is not rejected here; only empty text is.
                    If Me.IncrementTextbox.Text.Trim.Length = 0 Then
                        errorMessage += "Please enter the increment." & Environment.NewLine
                    End If
                Else
                    If IncrementVariableCombobox.SelectedItem Is Nothing OrElse IncrementVariableCombobox.SelectedItem.ToString = SelectNewVariable Then
                        errorMessage += "Please select the increment variable." & Environment.NewLine
                    End If

                End If

            Else
                ' Different connection manager. Validating here.
                If ConnectionManagerCombobox.EditValue Is Nothing OrElse ConnectionManagerCombobox.SelectedItem.ToString = SelectConnectionManager Then
                    ' Returns at once because the version and table checks below need a real
                    ' connection manager.
                    errorMessage += "Please select a connection manager." & Environment.NewLine
                    ' Stops here so SelectedConnectionManager is never resolved from a placeholder
                    ' item.
                    Return errorMessage
                End If

                ' Converted with Convert.ToInt64; for example -5 adds the message while 0 and
                ' larger values pass.
                If Convert.ToInt64(Me.MaxValueEdit.EditValue) < 0 Then
                    errorMessage += "The max value cannot be negative." & Environment.NewLine
                End If

                ' An empty table name adds a message and skips the database round trip entirely.
                If Me.TableTextbox.Text.Trim.Length = 0 Then
                    errorMessage += "Please enter the table name." & Environment.NewLine
                Else
                    Try
                        ' Version checking is on, so a server below the required major version
                        ' throws here and the outer catch adds its message.
                        Dim connection As DbConnection = Me.GetConnectionFromConnectionManager(SelectedConnectionManager, True)

                        ' A Nothing connection, which happens when SelectedConnectionManager
                        ' resolves to Nothing, skips the table test without adding any message.
                        If connection IsNot Nothing Then

                            Try
                                ' The query "select * from T where 1=2" returns no rows but fails
                                ' when T does not exist, so running it tests the table's
                                ' existence; the typed name goes through FixTableName first.
                                Dim command As DbCommand = SharedMethods.GetCommand(SelectedConnectionManager, String.Format("select * from {0} where 1=2", SharedMethods.FixTableName(Me.TableTextbox.Text)), connection, 0)
                                If connection.State = ConnectionState.Closed Then
                                    connection.Open()
                                End If
                                ' Only whether ExecuteScalar throws matters; a missing table lands
                                ' in the catch and becomes a validation message.
                                Dim objResult As Object = command.ExecuteScalar()
                                connection.Close()
                            Catch ex As Exception
                                errorMessage += "Could not verify table '" & Me.TableTextbox.Text & ". The error returned was '" & ex.Message & ". Please verify the table exists or click 'Create Table' before saving if '" & Me.TableTextbox.Text & " does not exist yet."
                            Finally
                                ' Closes the connection when the query threw after it was opened,
                                ' so it is never left open.
                                If connection IsNot Nothing AndAlso connection.State = ConnectionState.Open Then
                                    connection.Close()
                                End If
                            End Try

                        End If


                    Catch ex As Exception
                        ' Reached when the version check or acquiring the connection throws. The
                        ' table test is then skipped, and the error's own text is added.
                        errorMessage += "Could not find get a connection from the connection manager. The error returned was '" & ex.Message & "'." & Environment.NewLine
                    End Try
                End If

                ' The increment is checked in database mode as well, with the negative check added
                ' here.
                If IncrementRadioGroup.EditValue.ToString = "Text" Then

                    If Me.IncrementTextbox.Text.Trim.Length = 0 Then
                        errorMessage += "Please enter the increment." & Environment.NewLine
                    Else
                        ' Validate that increment cannot be negative
                        Dim incrementValue As Integer = 0
                        ' TryParse must succeed for the negative check to apply: "-1" adds the
                        ' message, "3" passes, and "abc" adds nothing here and is left to
                        ' IncrementTextbox_Validating.
                        If Integer.TryParse(Me.IncrementTextbox.Text.Trim, incrementValue) AndAlso incrementValue < 0 Then
                            errorMessage += "The increment cannot be negative." & Environment.NewLine
                        End If
                    End If
                Else
                    ' Validate that a variable is selected
                    If IncrementVariableCombobox.SelectedItem Is Nothing OrElse IncrementVariableCombobox.SelectedItem.ToString = SelectNewVariable Then
                        errorMessage += "Please select the increment variable." & Environment.NewLine
                    End If

                End If
            End If
        End If

        ' Empty when every check passed, which SaveButton_Click treats as permission to save.
        Return errorMessage

    End Function

    ''' <summary>
    ''' Fills the header label, description and icon when the form loads; failures only show a
    ''' message.
    ''' </summary>
    Private Sub SurrogateKeyTransformForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try

            Me.TaskNameLabel.Text = "Surrogate Key Transform"
            Me.TaskDescriptionLabel.Text = "Adds a unique key to each row in the transform"
            Me.IconPictureBox.Image = My.Resources.SurrogateKey_small

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try

    End Sub

    ''' <summary>
    ''' Copies stored custom properties into controls, checking each property and its value for
    ''' Nothing before use so designer defaults stay when nothing is stored. Each source radio group
    ''' is set before its value is applied, so the value goes to the textbox or combobox that
    ''' matches the source; a missing source defaults to "Text".
    ''' </summary>
    Private Sub LoadMetaData()

        Dim keyColumnName As IDTSCustomProperty100 = _MetaData.CustomPropertyCollection("KeyColumnName")
        If keyColumnName IsNot Nothing Then
            If keyColumnName.Value IsNot Nothing Then
                OutputColumnName.Text = keyColumnName.Value.ToString
            End If
        End If

        Dim valueEnum As IDTSCustomProperty100 = _MetaData.CustomPropertyCollection("ExecutionMode")

        If valueEnum IsNot Nothing Then
            ' Setting EditValue raises CounterOptionRadioGroup_EditValueChanged, which in database
            ' mode writes a default table name; the stored table name is read just below and
            ' overwrites it.
            CounterOptionRadioGroup.EditValue = CInt(valueEnum.Value)

            If CType(CounterOptionRadioGroup.EditValue, Integer) = TaskFactory.Enums.SurrogateKeyExecutionMode.SaveCounterToDatabase Then
                ' Refills the connection list passing the ID of the manager bound to
                ' StorageConnectionName so that manager is preselected.
                LoadDBConnectionManagersIntoCombobox(ConnectionManagerCombobox, _Connections, GetConnectionManagerID("StorageConnectionName", _MetaData))
                Dim tableProperty As IDTSCustomProperty100 = _MetaData.CustomPropertyCollection("StorageTableName")
                If tableProperty IsNot Nothing AndAlso tableProperty.Value IsNot Nothing Then
                    TableTextbox.Text = tableProperty.Value.ToString
                End If
            End If
        End If

        Dim Increment As IDTSCustomProperty100 = _MetaData.CustomPropertyCollection("KeyIncrement")
        If Not Increment Is Nothing Then
            If Not Increment.Value Is Nothing Then
                ' The popup edit displays the stored increment, whether it is a number or a
                ' variable name.
                IncrementPopupContainerEdit.EditValue = (Increment.Value)
            End If
        End If
        Dim IncrementSource As IDTSCustomProperty100 = _MetaData.CustomPropertyCollection("KeyIncrementSource")
        If IncrementSource IsNot Nothing AndAlso IncrementSource.Value IsNot Nothing Then
            ' The source value is assigned before the increment value is placed, and its change
            ' handler switches which control is visible.
            IncrementRadioGroup.EditValue = IncrementSource.Value
        Else
            ' Older or new components with no stored source are treated as Text.
            IncrementRadioGroup.EditValue = "Text"
        End If
        ' Applied after the source so a variable name is selected in the combobox and a number
        ' goes into the textbox.
        If Increment IsNot Nothing AndAlso Increment.Value IsNot Nothing Then
            If IncrementRadioGroup.EditValue.ToString = "Variable" Then
                IncrementVariableCombobox.SelectedItem = Increment.Value
            Else
                IncrementTextbox.Text = Increment.Value.ToString
            End If
        End If
        Dim Seed As IDTSCustomProperty100 = _MetaData.CustomPropertyCollection("KeySeed")
        If Not Seed Is Nothing Then
            If Not Seed.Value Is Nothing Then
                ' The popup edit displays the stored seed, number or variable name alike.
                SeedPopupContainerEdit.EditValue = Seed.Value
            End If
        End If
        Dim SeedSource As IDTSCustomProperty100 = _MetaData.CustomPropertyCollection("KeySeedSource")
        If SeedSource IsNot Nothing AndAlso SeedSource.Value IsNot Nothing Then
            SeedRadioGroup.EditValue = SeedSource.Value
        Else
            ' A missing seed source defaults to Text, as for the increment.
            SeedRadioGroup.EditValue = "Text"
        End If
        If Seed IsNot Nothing AndAlso Seed.Value IsNot Nothing Then
            If SeedRadioGroup.EditValue.ToString = "Variable" Then
                ' Selecting by the stored value only works when that variable name is present in
                ' the list filled by the constructor.
                SeedVariableComboBox.SelectedItem = Seed.Value
            Else
                SeedTextbox.Text = Seed.Value.ToString
            End If
        End If


        'Max Value

        Dim MaxValue As IDTSCustomProperty100 = _MetaData.CustomPropertyCollection("MaxValue")
        If Not MaxValue Is Nothing Then
            If Not MaxValue.Value Is Nothing Then
                ' The stored max value is converted to Int64 before being placed in the editor.
                MaxValueEdit.EditValue = Convert.ToInt64(MaxValue.Value)
            End If
        End If

        Dim CycleValue As IDTSCustomProperty100 = _MetaData.CustomPropertyCollection("CycleValue")
        If Not CycleValue Is Nothing Then
            If Not CycleValue.Value Is Nothing Then
                ' Stored values are converted with Convert.ToBoolean, so strings such as "True"
                ' also work.
                CycleValueCheckbox.Checked = Convert.ToBoolean(CycleValue.Value)
            End If
        End If

        Dim ResetSeedValue As IDTSCustomProperty100 = _MetaData.CustomPropertyCollection("ResetSeedValueAfterRun")
        If Not ResetSeedValue Is Nothing Then
            If Not ResetSeedValue.Value Is Nothing Then
                ' Loaded in every mode, even though the checkbox is disabled in ResetCounter mode.
                ResetSeedValueCheckbox.Checked = Convert.ToBoolean(ResetSeedValue.Value)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Runs before the seed popup closes; setting e.Cancel keeps it open until a seed is typed or a
    ''' real variable chosen. Skipped while a cancel button is restoring cached values so the
    ''' restore can close the popup.
    ''' </summary>
    Private Sub SeedPopupContainerEdit_QueryCloseUp(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles SeedPopupContainerEdit.QueryCloseUp
        If Not _isCancellingIncrementPopup Then
            If SeedRadioGroup.EditValue.ToString = "Text" Then
                If Me.SeedTextbox.Text.Trim.Length = 0 Then

                    Dim retVal As DialogResult = MessageHandler.ShowMessage("Please enter the Seed.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                    ' Cancelling the close-up keeps the popup open and the user's entry in place.
                    e.Cancel = True

                End If
            Else
                ' Validate that a variable is selected
                If SeedVariableComboBox.SelectedItem Is Nothing OrElse SeedVariableComboBox.SelectedItem.ToString = SelectNewVariable Then
                    MessageHandler.ShowMessage("Please select the variable to be used for the Seed.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                    e.Cancel = True
                End If
            End If
        End If


    End Sub

    ''' <summary>
    ''' Copies the typed text or selected variable into the popup edit's displayed value, then
    ''' closes the popup; ClosePopup raises IncrementPopupContainerEdit_QueryCloseUp, which may keep
    ''' it open.
    ''' </summary>
    Private Sub IncrementPopupOKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IncrementPopupOKButton.Click
        Try

            If Me.IncrementRadioGroup.EditValue.ToString = "Text" Then
                Me.IncrementPopupContainerEdit.EditValue = Me.IncrementTextbox.Text
            Else
                Me.IncrementPopupContainerEdit.EditValue = Me.IncrementVariableCombobox.SelectedItem
            End If

            ' Closes through the owning edit so the normal close-up check runs.
            ClosePopupContainerEditForControl(IncrementPopupContainer)

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try

    End Sub

    ''' <summary>
    ''' Finds the PopupContainerEdit that owns the container and cancels its popup; does nothing
    ''' when no edit owns the container.
    ''' </summary>
    Private Sub CancelPopupContainerEditForControl(ByVal popupContainerControl As PopupContainerControl)
        If popupContainerControl.OwnerEdit IsNot Nothing Then
            Dim dteToolsPopupContainerEdit As PopupContainerEdit = CType(popupContainerControl.OwnerEdit, PopupContainerEdit)
            dteToolsPopupContainerEdit.CancelPopup()
        End If
    End Sub

    ''' <summary>
    ''' Same lookup as CancelPopupContainerEditForControl but closes the popup, which raises the
    ''' owner's QueryCloseUp event.
    ''' </summary>
    Private Sub ClosePopupContainerEditForControl(ByVal popupContainerControl As PopupContainerControl)

        If popupContainerControl.OwnerEdit IsNot Nothing Then
            Dim objPopupContainerEdit As PopupContainerEdit = CType(popupContainerControl.OwnerEdit, PopupContainerEdit)
            objPopupContainerEdit.ClosePopup()
        End If

    End Sub

    ''' <summary>
    ''' Restores the radio choice and value captured by the last QueryPopUp, then closes the popup
    ''' with _isCancellingIncrementPopup set so validation is skipped. The flag is cleared after the
    ''' close and again in the catch, so an error does not leave validation off.
    ''' </summary>
    Private Sub IncrementPopupCancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IncrementPopupCancelButton.Click
        Try
            _isCancellingIncrementPopup = True
            ' The radio group is restored first so its change handler shows the right control
            ' before the cached value is written into it.
            Me.IncrementRadioGroup.EditValue = _IncrementSourceCache
            If Me.IncrementRadioGroup.EditValue.ToString = "Variable" Then
                ' In Variable mode the cached string is reselected as the combobox item; in Text
                ' mode it becomes the textbox text.
                Me.IncrementVariableCombobox.SelectedItem = _IncrementVariableCache
            Else
                Me.IncrementTextbox.Text = _IncrementVariableCache
            End If

            ' The popup edit's displayed value is not changed by a cancel, only the controls
            ' inside the popup.
            ClosePopupContainerEditForControl(Me.IncrementPopupContainer)

            _isCancellingIncrementPopup = False

        Catch ex As Exception
            _isCancellingIncrementPopup = False
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try

    End Sub

    ''' <summary>
    ''' Copies the typed seed or selected variable into the popup edit's displayed value, then
    ''' closes the popup, which raises SeedPopupContainerEdit_QueryCloseUp.
    ''' </summary>
    Private Sub SeedPopupOkButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SeedPopupOkButton.Click
        Try

            If Me.SeedRadioGroup.EditValue.ToString = "Text" Then
                Me.SeedPopupContainerEdit.EditValue = Me.SeedTextbox.Text
            Else
                Me.SeedPopupContainerEdit.EditValue = Me.SeedVariableComboBox.SelectedItem
            End If

            ClosePopupContainerEditForControl(SeedPopupContainer)

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try

    End Sub

    ''' <summary>
    ''' Same restore as the increment cancel, reading the shared cache fields that
    ''' SeedPopupContainerEdit_QueryPopUp filled when this popup opened; the shared flag also
    ''' suppresses the seed close-up check.
    ''' </summary>
    Private Sub SeedPopupCancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SeedPopupCancelButton.Click
        Try
            _isCancellingIncrementPopup = True
            ' Setting the seed radio group first lets SeedRadioGroup_EditValueChanged switch the
            ' visible control before the value is restored.
            Me.SeedRadioGroup.EditValue = _IncrementSourceCache
            If Me.SeedRadioGroup.EditValue.ToString = "Variable" Then
                Me.SeedVariableComboBox.SelectedItem = _IncrementVariableCache
            Else
                Me.SeedTextbox.Text = _IncrementVariableCache
            End If

            ClosePopupContainerEditForControl(Me.SeedPopupContainer)

            _isCancellingIncrementPopup = False

        Catch ex As Exception
            _isCancellingIncrementPopup = False
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try

    End Sub

    ''' <summary>
    ''' Keeps exactly one of the increment textbox and variable combobox visible, matching the
    ''' chosen source.
    ''' </summary>
    Private Sub IncrementRadioGroup_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles IncrementRadioGroup.EditValueChanged
        Try
            If Me.IncrementRadioGroup.EditValue.ToString = "Variable" Then
                Me.IncrementTextbox.Visible = False
                Me.IncrementVariableCombobox.Visible = True
            Else
                Me.IncrementTextbox.Visible = True
                Me.IncrementVariableCombobox.Visible = False
            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps exactly one of the seed textbox and variable combobox visible, matching the chosen
    ''' source.
    ''' </summary>
    Private Sub SeedRadioGroup_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SeedRadioGroup.EditValueChanged
        Try
            If Me.SeedRadioGroup.EditValue.ToString = "Variable" Then
                Me.SeedTextbox.Visible = False
                Me.SeedVariableComboBox.Visible = True
            Else
                Me.SeedTextbox.Visible = True
                Me.SeedVariableComboBox.Visible = False
            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Runs before the increment popup closes; e.Cancel keeps it open while the text is empty or no
    ''' real variable is chosen. Skipped during a cancel restore.
    ''' </summary>
    Private Sub IncrementPopupContainerEdit_QueryCloseUp(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles IncrementPopupContainerEdit.QueryCloseUp
        Try
            If Not _isCancellingIncrementPopup Then
                If IncrementRadioGroup.EditValue.ToString = "Text" Then
                    If Me.IncrementTextbox.Text.Trim.Length = 0 Then
                        MessageHandler.ShowMessage("Please enter the increment.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                        e.Cancel = True
                    End If
                Else
                    ' Validate that a variable is selected
                    If IncrementVariableCombobox.SelectedItem Is Nothing OrElse IncrementVariableCombobox.SelectedItem.ToString = SelectNewVariable Then
                        MessageHandler.ShowMessage("Please select the variable to be used for the increment.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                        e.Cancel = True
                    End If
                End If
            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' ReloadScope runs with the popup container sent to the back, and the container is brought to
    ''' the front again afterwards.
    ''' </summary>
    Private Sub IncrementVariableCombobox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles IncrementVariableCombobox.SelectedIndexChanged
        IncrementPopupContainer.SendToBack()
        ReloadScope(IncrementVariableCombobox)
        IncrementPopupContainer.BringToFront()
    End Sub

    ''' <summary>
    ''' Sends the popup container and combobox back six times (Counter 0 to 5) before ReloadScope,
    ''' then brings both to the front again.
    ''' </summary>
    Private Sub SeedVariableComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SeedVariableComboBox.SelectedIndexChanged

        For Counter As Integer = 0 To 5
            SeedPopupContainer.SendToBack()
            SeedVariableComboBox.SendToBack()
        Next

        ReloadScope(SeedVariableComboBox)

        SeedPopupContainer.BringToFront()
        SeedVariableComboBox.BringToFront()

    End Sub

    ''' <summary>
    ''' Acts only when the selected item is the CreateNewVariable item: the designer's variable
    ''' service prompts for a new Integer user variable, suggested name NewVariable, with the
    ''' combobox window as owner. On success the combobox is refilled with the new variable
    ''' selected; when the prompt returns Nothing the first item is selected. An empty selection
    ''' exits at once.
    ''' </summary>
    Private Sub ReloadScope(ByVal c As ComboBoxEdit)

        Try
            If c.SelectedItem Is Nothing Then
                Exit Sub
            End If
            If c.SelectedItem.ToString = CreateNewVariable Then

                Dim objDtsContainer As DtsContainer = Nothing

                ' Instantiate a wrapper around the combobox window handle
                Dim win As New Win32WindowWrapper(c.Handle)

                ' The service is fetched with TryCast, so a provider without it yields Nothing,
                ' the call throws, and the catch shows the error.
                Dim varNewVariable As Variable = TryCast(_Provider.GetService(GetType(Microsoft.SqlServer.Dts.Runtime.Design.IDtsVariableService)), Microsoft.SqlServer.Dts.Runtime.Design.IDtsVariableService).PromptAndCreateVariable(win, objDtsContainer, "NewVariable", "User", GetType(Integer))

                If varNewVariable IsNot Nothing Then
                    ' Refilling with the new name both adds the variable to the list and selects
                    ' it.
                    LoadVariablesIntoComboBox(_Variables, c, GetIntTypeCodes(), varNewVariable.Name)
                Else
                    ' Resetting to index 0 moves the selection off the create-variable item when
                    ' the prompt produced no variable.
                    c.SelectedIndex = 0
                End If
            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try

    End Sub


    ''' <summary>
    ''' Snapshots the increment source and value before the popup opens so the cancel button can
    ''' restore them. If Variable mode has no selected item, ToString throws, the error is shown,
    ''' and the popup still opens because e.Cancel is untouched.
    ''' </summary>
    Private Sub IncrementPopupContainerEdit_QueryPopUp(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles IncrementPopupContainerEdit.QueryPopUp
        Try

            _IncrementSourceCache = Me.IncrementRadioGroup.EditValue.ToString
            If _IncrementSourceCache = "Variable" Then
                _IncrementVariableCache = Me.IncrementVariableCombobox.SelectedItem.ToString
            Else
                _IncrementVariableCache = Me.IncrementTextbox.Text
            End If

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Snapshots the seed source and value into the same cache fields the increment popup uses,
    ''' replacing whatever the increment popup stored.
    ''' </summary>
    Private Sub SeedPopupContainerEdit_QueryPopUp(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles SeedPopupContainerEdit.QueryPopUp
        Try

            _IncrementSourceCache = Me.SeedRadioGroup.EditValue.ToString
            If _IncrementSourceCache = "Variable" Then
                _IncrementVariableCache = Me.SeedVariableComboBox.SelectedItem.ToString
            Else
                _IncrementVariableCache = Me.SeedTextbox.Text
            End If

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub


    ''' <summary>
    ''' Keeps focus in the textbox (e.Cancel) while the text is not an Integer or is zero; only zero
    ''' gets a message. For example "5" and "-2" pass, "0" shows the message, and "1.5" or empty
    ''' text are rejected silently.
    ''' </summary>
    Private Sub IncrementTextbox_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles IncrementTextbox.Validating
        Try
            Dim Newseed As Integer = 0
            If Not Integer.TryParse(IncrementTextbox.Text, Newseed) Then
                e.Cancel = True
            Else
                If Newseed = 0 Then
                    MessageHandler.ShowErrorMessage("Increment cannot be 0.", "Error", Nothing, False)
                    e.Cancel = True

                End If
            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
            e.Cancel = True
        End Try
    End Sub

    ''' <summary>
    ''' Any text that parses as an Integer passes, zero and negatives included; for example "-3" is
    ''' accepted while "abc" keeps focus silently.
    ''' </summary>
    Private Sub SeedTextbox_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles SeedTextbox.Validating
        Try
            Dim Newseed As Integer = 0
            If Not Integer.TryParse(SeedTextbox.Text, Newseed) Then
                e.Cancel = True
            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
            e.Cancel = True
        End Try
    End Sub

    ''' <summary>
    ''' ResetCounter disables the database controls and the reset-seed checkbox; any other mode
    ''' enables them and writes the default table name. Exceptions from this handler are ignored.
    ''' </summary>
    Private Sub CounterOptionRadioGroup_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CounterOptionRadioGroup.EditValueChanged
        Try

            If CType(CounterOptionRadioGroup.EditValue, Integer) = TaskFactory.Enums.SurrogateKeyExecutionMode.ResetCounter Then
                ConnectionManagerCombobox.Enabled = False
                TableTextbox.Enabled = False
                CreateTableButton.Enabled = False
                DatabaseOptionsGroupbox.Enabled = False
                ResetSeedValueCheckbox.Enabled = False
            Else
                ConnectionManagerCombobox.Enabled = True
                TableTextbox.Enabled = True
                CreateTableButton.Enabled = True
                ' Runs on every change into a non-reset mode, replacing any table name typed
                ' earlier; LoadMetaData puts the stored name back after this handler runs.
                TableTextbox.Text = "dbo.SSISOpsSurrogateKey"
                DatabaseOptionsGroupbox.Enabled = True
                ResetSeedValueCheckbox.Enabled = True
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Resolves the selected item's text to a package connection manager via
    ''' GetConnectionManagerByName; with nothing selected, ToString on a Nothing item throws.
    ''' </summary>
    Private Function SelectedConnectionManager() As ConnectionManager
        Return GetConnectionManagerByName(ConnectionManagerCombobox.SelectedItem.ToString(), _Connections)
    End Function

    ''' <summary>
    ''' Requires a real connection manager rather than one of the create items. Builds a CREATE
    ''' TABLE script, shows it in a Yes/No box and runs it only on Yes. {0} is the FixTableName
    ''' result and {1} the GetJustTableName result; if these were dbo.Counter and Counter, the key
    ''' and index would be PK_Counter and IX_Counter.
    ''' </summary>
    Private Sub CreateTableButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CreateTableButton.Click
        Try
            ' Checking if connection manager string was selected
            If ConnectionManagerCombobox.EditValue Is Nothing OrElse _
               ConnectionManagerCombobox.SelectedItem.ToString() = "<Create New ADO.net Connection>" OrElse _
               ConnectionManagerCombobox.SelectedItem.ToString() = "<Create New OLEDB Connection>" Then
                Dim objResult As DialogResult = MessageHandler.ShowMessage("Please choose a connection manager", _
                                                                       "Information", _
                                                                       MessageBoxButtons.OK, _
                                                                       MessageBoxIcon.Information, _
                                                                       Nothing)
                Return
            End If

            Dim fullTableName As String = SharedMethods.FixTableName(Me.TableTextbox.Text)
            Dim shortTableName As String = SharedMethods.GetJustTableName(fullTableName)
            ' Uses the version check, so a server below the required major version throws here and
            ' the outer catch reports it before any script is shown.
            Dim connection As DbConnection = Me.GetConnectionFromConnectionManager(SelectedConnectionManager, True)
            ' The counter table has an identity ID as clustered primary key, a bigint CurrentValue
            ' and a varchar(50) RowIdentifier with its own nonclustered index.
            Dim script As String = "CREATE TABLE {0}" & vbCrLf & _
                                   "(ID int IDENTITY(1,1) NOT NULL, " & vbCrLf & _
                                   "CurrentValue bigint NOT NULL, " & vbCrLf & _
                                   "RowIdentifier varchar(50) NOT NULL," & vbCrLf & _
                                   "CONSTRAINT [PK_{1}] PRIMARY KEY CLUSTERED (ID ASC) " & vbCrLf & _
                                   ") ON [PRIMARY]" & vbCrLf & vbCrLf & _
                                   "CREATE NONCLUSTERED INDEX [IX_{1}] ON {0}(RowIdentifier)"


            ' A Nothing connection ends the click silently without showing the script.
            If connection IsNot Nothing Then

                If System.Windows.Forms.MessageBox.Show("About to execute the following script: " & vbCrLf & vbCrLf & String.Format(script, fullTableName, shortTableName) & vbCrLf & vbCrLf & "Are you sure you want to run this script?", "Create Table?", MessageBoxButtons.YesNo) = System.Windows.Forms.DialogResult.Yes Then

                    Try
                        script = String.Format(script, fullTableName, shortTableName)
                        Dim command As DbCommand = SharedMethods.GetCommand(SelectedConnectionManager, script, connection, 0)
                        If connection.State = ConnectionState.Closed Then
                            connection.Open()
                        End If
                        ' The whole batch runs through ExecuteScalar; success is judged only by
                        ' the absence of an exception.
                        Dim objResult As Object = command.ExecuteScalar()
                        connection.Close()
                        System.Windows.Forms.MessageBox.Show(String.Format("Table '{0}' created!", shortTableName))
                    Catch ex As Exception
                        System.Windows.Forms.MessageBox.Show("Could not create table: " & ex.Message)
                    Finally
                        ' Closes the connection when the script failed after opening it.
                        If connection.State = ConnectionState.Open Then
                            connection.Close()
                        End If
                    End Try

                End If

            End If

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error Occurred", Nothing, False)
        End Try

    End Sub


    ''' <summary>
    ''' A method that uses a connection manager in the package to get the correct patter SqlConnection or OleDbConnection object
    ''' </summary>
    ''' <param name="manager">DTS Manager used to connect to the Database</param>
    ''' <param name="checkSqlVersion">Check if the connection is version check is targeting a SQL 2005 database</param>
    ''' <returns>DbConnection object of the correct type from the ConnectionManager passed into the function</returns>
    ''' <remarks></remarks>
    Protected Function GetConnectionFromConnectionManager(ByVal manager As ConnectionManager, Optional ByVal checkSqlVersion As Boolean = True) As DbConnection

        ' Returns Nothing for a Nothing manager, which callers treat as skipping the database
        ' step. Managers whose CreationName contains "ADO" are read through AcquireConnection; all
        ' others are treated as OLE DB and read through GetConnectionForSchema. With
        ' checkSqlVersion, the text before the first dot of productversion is the major version:
        ' "10.50.1600.1" gives 10 and passes, "8.00.2039" gives 8 and throws.
        Dim minSqlServerVersion As Byte = CByte(9) ' SQL 2008 = 10, SQL 2005 = 9
        If manager Is Nothing Then
            Return Nothing
        Else

            Dim connection As DbConnection = Nothing

            ' Determine the type of connection manager and make the matching connection object
            If manager.CreationName.Contains("ADO") Then
                ' Both TryCasts yield Nothing on a type mismatch, which the check below turns into
                ' an exception naming the manager.
                connection = TryCast(TryCast(manager.InnerObject, Microsoft.SqlServer.Dts.Runtime.Wrapper.ConnectionManagerAdoNet).AcquireConnection(Nothing), DbConnection)
            Else
                ' CType throws when the inner object or returned connection is not of the expected
                ' type, and the caller's catch reports it.
                connection = CType(CType(manager.InnerObject, Microsoft.SqlServer.Dts.Runtime.Wrapper.IDTSConnectionManagerDatabaseParameters100).GetConnectionForSchema(), System.Data.OleDb.OleDbConnection)
            End If

            ' Turns a missing connection into an exception so callers report a message instead of
            ' proceeding.
            If connection Is Nothing Then
                Throw New Exception(String.Format("Could not open connection using the {0} connection manager", manager.Name))
            End If

            If checkSqlVersion Then
                ' Check to ensure the version of SQL Server being used is 2005 or higher.
                Dim command As DbCommand = SharedMethods.GetCommand(manager, "select SERVERPROPERTY('productversion') as ProductVersion", connection, 0)
                ' Opens only if closed, then closes right after the query, so the connection is
                ' handed back closed.
                If connection.State = ConnectionState.Closed Then
                    connection.Open()
                End If
                Dim objResult As Object = command.ExecuteScalar()
                connection.Close()

                If Not objResult Is Nothing Then
                    ' Converted to Byte, so a major version above 255 would throw; the comparison
                    ' below uses the value 9 set at the top.
                    Dim localDatabaseVersion As Byte = Convert.ToByte(objResult.ToString.Substring(0, objResult.ToString.IndexOf(".")))
                    If localDatabaseVersion < minSqlServerVersion Then
                        Throw New Exception("The minimum version of SQL Server required to run Surrogate Transform is SQL Server 2005.")
                    End If
                End If
            End If

            ' Returned closed; callers open it themselves before running their own command.
            Return connection
        End If
    End Function


    ''' <summary>
    ''' The SelectConnectionManager item does nothing. The two create items ask the designer's
    ''' connection service for a new ADO.NET SQL or OLE DB manager, then refill the list with that
    ''' manager preselected, or with no preselection when the first returned item is not a
    ''' ConnectionManager. An empty result selects the first item; a missing service does nothing.
    ''' </summary>
    Private Sub ConnectionManagerCombobox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ConnectionManagerCombobox.SelectedIndexChanged
        Try


            Select Case ConnectionManagerCombobox.SelectedItem.ToString()
                Case SelectConnectionManager
                    ' Do nothing
                    Return
                Case "<Create New ADO.net Connection>", _
                     "<Create New OLEDB Connection>"
                    Dim filename As String = String.Empty

                    Dim connSvc As Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService
                    connSvc = TryCast(_Provider.GetService(GetType(Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService)), Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService)

                    If Not connSvc Is Nothing Then
                        Dim arr As ArrayList = Nothing
                        If ConnectionManagerCombobox.SelectedItem.ToString = "<Create New ADO.net Connection>" Then
                            ' The "ADO.NET:SQL" creation name limits the new manager to the SQL
                            ' client provider.
                            arr = connSvc.CreateConnection("ADO.NET:SQL") ' to create non sql ado.net with move column, try "System.Data.SqlClient.SqlConnection"
                        Else
                            arr = connSvc.CreateConnection("OLEDB")
                        End If

                        If arr IsNot Nothing AndAlso arr.Count > 0 Then
                            Dim connMgr As ConnectionManager = TryCast(arr(0), ConnectionManager)
                            If connMgr IsNot Nothing Then
                                ' Refilling with the new manager's ID makes it appear in the list
                                ' already selected.
                                LoadDBConnectionManagersIntoCombobox(ConnectionManagerCombobox, _Connections, connMgr.ID)
                            Else
                                LoadDBConnectionManagersIntoCombobox(ConnectionManagerCombobox, _Connections, String.Empty)
                            End If
                        Else
                            ' Index 0 moves the selection off the create item when no manager was
                            ' created.
                            ConnectionManagerCombobox.SelectedIndex = 0
                        End If
                    End If
            End Select
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
        End Try
    End Sub

    ''' <summary>
    ''' Wraps a raw window handle as an IWin32Window so ReloadScope can pass the combobox as owner
    ''' of the variable service's dialog.
    ''' </summary>
    Private Class Win32WindowWrapper
        Implements System.Windows.Forms.IWin32Window

        ''' <summary>
        ''' Handle given to the constructor and returned unchanged by Handle.
        ''' </summary>
        Private _hWnd As IntPtr

        Public Sub New(ByVal hWnd As IntPtr)
            _hWnd = hWnd
        End Sub


        Public ReadOnly Property Handle() As System.IntPtr Implements System.Windows.Forms.IWin32Window.Handle
            Get
                Return _hWnd
            End Get
        End Property
    End Class
End Class

End Namespace
