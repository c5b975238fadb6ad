' Lets a user edit, inside the package designer, the settings of a data flow component that adds a
' surrogate key column, and writes them back to the component's metadata. The constructor keeps
' the package connections, variables, component metadata and service provider in fields, fills the
' combo boxes, then LoadSavedProperties copies the stored custom properties into the controls. Two
' counter modes exist: mode 1 takes the seed and increment from typed text or a variable, and mode
' 2 keeps the counter in a database table reached through a connection manager. The seed and
' increment are edited in popups: QueryPopUp snapshots the current values into shared fields, the
' cancel buttons restore them while mCancelClicked makes QueryCloseUp skip its checks, and the OK
' buttons copy the values into the popup editors. SaveButton_Click runs ValidateForm, writes every
' property through the design-time wrapper, reinitializes the metadata and closes the dialog with
' OK.
Imports ZENMEFEN.TaskFactory.UI
Imports System.Data.Common
Imports System.Data.OleDb
Imports ZENMEFEN.TaskFactory.SurrogateKeyTransform
Imports DevExpress.XtraEditors

Namespace SurrogateKeyTransform.UI
''' <summary>
''' Holds the package objects passed to its constructor for the life of the dialog, and every
''' handler reads or writes those fields rather than receiving them again.
''' </summary>
Public Class SurrogateKeyTransformForm

#Region "Class Level Variables"
    ''' <summary>
    ''' Package connection managers. They fill the connection combo box, and the selected name is
    ''' resolved against them when testing, creating or saving.
    ''' </summary>
    Private mConnections As Microsoft.SqlServer.Dts.Runtime.Connections = Nothing
    ''' <summary>
    ''' Package variables. They fill the seed and increment combo boxes and are reloaded after a new
    ''' variable is created.
    ''' </summary>
    Private mVariables As Microsoft.SqlServer.Dts.Runtime.Variables = Nothing
    ''' <summary>
    ''' Component metadata. It is the source of the saved custom properties and the target of the
    ''' output column rename and the runtime connection.
    ''' </summary>
    Private mMetaData As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSComponentMetaData100 = Nothing
    ''' <summary>
    ''' Stays Nothing until a save gets past validation, because the design-time wrapper is only
    ''' instantiated in SaveButton_Click.
    ''' </summary>
    Private mDesignTimeComponent As Microsoft.SqlServer.Dts.Pipeline.Wrapper.CManagedComponentWrapper = Nothing
    Private mDestinationMetaDataTable As System.Data.DataTable = Nothing
    ''' <summary>
    ''' Supplies the variable and connection services that the "create new" combo box entries use.
    ''' </summary>
    Private mServiceProvider As System.IServiceProvider
    ''' <summary>
    ''' Snapshot of the seed or increment source ("Text" or "Variable") taken when a popup opens.
    ''' Each QueryPopUp handler overwrites it, so the seed and increment popups share it.
    ''' </summary>
    Private mPreviousTypeSelection As String = String.Empty
    ''' <summary>
    ''' Snapshot of the text or variable name taken together with mPreviousTypeSelection and
    ''' restored by the matching cancel button.
    ''' </summary>
    Private mPreviousText As String = String.Empty
    ''' <summary>
    ''' True only while a cancel button restores the old values and closes its popup, so that
    ''' QueryCloseUp does not reject the restored values.
    ''' </summary>
    Private mCancelClicked As Boolean = False
#End Region

#Region "Properties"
    ''' <summary>
    ''' Always reports true. The setter ignores any assigned value.
    ''' </summary>
    Protected Overrides Property IsFreeTask() As Boolean
        Get
            Return True
        End Get
        Set(ByVal value As Boolean)
            ' You cannot set IsFree
        End Set
    End Property

    ''' <summary>
    ''' Returns a fixed help key. Assignments are discarded.
    ''' </summary>
    Protected Overrides Property HelpLinkURL() As String
        Get
            Return "taskfactory-help-surrogatekey"
        End Get
        Set(ByVal value As String)
            ' You cannot set this
        End Set
    End Property
#End Region

#Region "Constructors"

    Public Sub New(ByVal connections As Microsoft.SqlServer.Dts.Runtime.Connections, ByVal variables As Microsoft.SqlServer.Dts.Runtime.Variables, ByVal metaData As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSComponentMetaData100, ByVal serviceProvider As IServiceProvider)

        ' Skin setup has its own Try, so a failure there only leaves the default look and the form
        ' is still built.
        Try

            DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Black"
            DevExpress.Skins.SkinManager.EnableFormSkins()
            DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()
        Catch ex As Exception

        End Try
        InitializeComponent()

        ' The fields are assigned before anything loads, because LoadSavedProperties and the
        ' loading helpers read mMetaData and mConnections.
        Try
            '   Store a private reference to the connections and variables
            mConnections = connections
            mVariables = variables
            mMetaData = metaData
            mServiceProvider = serviceProvider

            '   Load variables into comboboxes

            LoadVariablesIntoComboBox(mVariables, Me.SeedVariableComboBox, GetIntTypeCodes, String.Empty)

            ' The seed and increment combo boxes are both filtered to the integer type codes, so
            ' only integer variables are offered.
            LoadVariablesIntoComboBox(mVariables, Me.IncrementVariableCombobox, GetIntTypeCodes, String.Empty)

            ' The first load passes no selection. In database mode LoadSavedProperties loads the
            ' list again with the saved manager's ID.
            LoadDBConnectionManagersIntoCombobox(Me.ConnectionManagerCombobox, mConnections, String.Empty)

            '   Load the local properties
            LoadSavedProperties()

        Catch ex As Exception
            ' A load failure is reported with this form as owner, and the form still opens with
            ' whatever was filled before the error.
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
        End Try

    End Sub
#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Builds one string of all problems, one per line. An empty result means the form is valid,
    ''' and SaveButton_Click refuses to save when the length is nonzero.
    ''' </summary>
    Private Function ValidateForm() As String

        Dim errorMessages As String = String.Empty

        '   Validate the form
        '   Output column name required
        If OutputColumnName.Text.Trim.Length = 0 Then
            errorMessages += "Please enter the output column name." & Environment.NewLine
        End If

        ' No selection gives a message. Value 1 checks the text or variable settings, and any
        ' other value is checked as database mode.
        If CounterOptionRadioGroup.EditValue Is Nothing Then
            errorMessages += "Please select the counter option for storage." & Environment.NewLine
        ElseIf CInt(CounterOptionRadioGroup.EditValue) = 1 Then
            '   Seed options
            If SeedRadioGroup.EditValue.ToString = "Text" Then
                If SeedTextbox.Text.Trim.Length = 0 Then
                    errorMessages += "Please enter the seed." & Environment.NewLine
                End If
            Else
                ' The SelectNewVariable placeholder entry counts as no selection.
                If SeedVariableComboBox.SelectedItem Is Nothing OrElse SeedVariableComboBox.SelectedItem.ToString = SelectNewVariable Then
                    errorMessages += "Please select the seed variable." & Environment.NewLine
                End If
            End If

            If IncrementRadioGroup.EditValue.ToString = "Text" Then
                If IncrementTextbox.Text.Trim.Length = 0 Then
                    errorMessages += "Please enter the increment." & Environment.NewLine
                End If
            Else
                If IncrementVariableCombobox.SelectedItem Is Nothing OrElse IncrementVariableCombobox.SelectedItem.ToString = SelectNewVariable Then
                    errorMessages += "Please select the increment variable." & Environment.NewLine
                End If
            End If

        Else


            ' Both an empty editor and the SelectConnectionManager placeholder count as no
            ' connection manager.
            If ConnectionManagerCombobox.EditValue Is Nothing OrElse ConnectionManagerCombobox.SelectedItem.ToString = SelectConnectionManager Then
                errorMessages += "Please select a connection manager." & Environment.NewLine
            Else
                ' Convert.ToInt64 turns a Nothing EditValue into 0, so an empty max value passes
                ' this check.
                If Convert.ToInt64(MaxValueEdit.EditValue) < 0 Then
                    errorMessages += "The max value cannot be negative." & Environment.NewLine
                End If
                If TableTextbox.Text.Trim.Length = 0 Then
                    errorMessages += "Please enter the table name." & Environment.NewLine
                Else

                    'make sure if the table grabbed exists is would continue with run command
                    Try
                        ' GetConnectionFromConnectionManager also runs its server version check by
                        ' default, so validation queries the server before it checks the table.
                        Dim con As DbConnection = GetConnectionFromConnectionManager(GetSelectedConnectionManager)
                        If Not con Is Nothing Then
                            Try
                                ' "where 1=2" matches no rows, so the query only proves that the
                                ' table name resolves. A missing table makes ExecuteScalar throw,
                                ' which leads to the message below.
                                Dim command As DbCommand = SharedMethods.GetCommand(GetSelectedConnectionManager, String.Format("select * from {0} where 1=2", SharedMethods.FixTableName(TableTextbox.Text)), con, 0)
                                If con.State = ConnectionState.Closed Then
                                    con.Open()
                                End If

                                command.ExecuteScalar()
                                ' The connection is closed on success here, and the Finally closes
                                ' it if an exception left it open.
                                con.Close()

                            Catch ex As Exception
                                ' The failure is added as a message rather than rethrown, so the
                                ' other checks still run and all problems are shown together.
                                errorMessages += "Could not verify table '" & TableTextbox.Text & ". The error returned was '" & ex.Message & ". Please verify the table exists or click 'Create Table' before saving if '" & TableTextbox.Text & " does not exist yet."
                            Finally
                                If con IsNot Nothing AndAlso con.State = ConnectionState.Open Then
                                    con.Close()
                                End If
                            End Try
                        End If

                    Catch ex As Exception
                        ' Any exception from GetConnectionFromConnectionManager, including the
                        ' minimum version check, ends up here, and its own text is added to this
                        ' message.
                        errorMessages += "Could not find get a connection from the connection manager. The error returned was '" & ex.Message & "'." & Environment.NewLine
                    End Try

                End If

                ' In database mode a typed increment must parse to a non-negative Int32. "-3"
                ' gives the negative message, while text that does not parse adds nothing here
                ' because IncrementTextbox_Validating rejects it.
                If IncrementRadioGroup.EditValue.ToString = "Text" Then
                    Dim incrementValue As Integer = 0
                    If IncrementTextbox.Text.Trim.Length = 0 Then
                        errorMessages += "Please enter the increment." & Environment.NewLine
                    ElseIf Integer.TryParse(IncrementTextbox.Text.Trim, incrementValue) AndAlso incrementValue < 0 Then
                        errorMessages += "The increment cannot be negative." & Environment.NewLine
                    End If
                Else
                    If IncrementVariableCombobox.SelectedItem Is Nothing OrElse IncrementVariableCombobox.SelectedItem.ToString = SelectNewVariable Then
                        errorMessages += "Please select the increment variable." & Environment.NewLine
                    End If
                End If

            End If
        End If

        Return errorMessages

    End Function
#End Region

#Region "Eventhandlers"

    ''' <summary>
    ''' Saving happens in this order: validate, instantiate the design-time wrapper, write the
    ''' properties, reinitialize the metadata, then close with OK.
    ''' </summary>
    Private Sub SaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveButton.Click

        Try

            '   Validate form
            Dim errorMessages As String = ValidateForm()
            ' Validation messages are shown and the method returns without setting DialogResult,
            ' so the dialog stays open.
            If errorMessages.Length > 0 Then
                MessageHandler.ShowMessage(errorMessages, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                Exit Sub
            End If

            '   Save the properties
            mDesignTimeComponent = mMetaData.Instantiate

            ' Only set these properties on the data flow if the user clicked save
            mDesignTimeComponent.SetComponentProperty("KeyColumnName", OutputColumnName.Text)
            ' Renames the first column of the first output directly on the metadata so that it
            ' matches KeyColumnName. The component must have at least one output with one column.
            mMetaData.OutputCollection(0).OutputColumnCollection(0).Name = OutputColumnName.Text

            ' The radio value is cast to the mode enum, so 1 and 2 must stay in step with the
            ' enum's values.
            mDesignTimeComponent.SetComponentProperty("ExecutionMode", CType(CInt(CounterOptionRadioGroup.EditValue), Enums.SurrogateKeyExecutionMode))
            If CInt(CounterOptionRadioGroup.EditValue) = 2 Then

                '  Add a runtime connection if one doesn't exist
                If mMetaData.RuntimeConnectionCollection.Count = 0 Then
                    Dim conn As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSRuntimeConnection100 = mMetaData.RuntimeConnectionCollection.New
                    conn.Name = "StorageConnectionName"
                    conn.Description = "Connection for the storage counter"
                End If

                ' Set the connection manager
                SharedMethods.SaveConnectionManager(mConnections(ConnectionManagerCombobox.SelectedItem.ToString), "StorageConnectionName", mMetaData)

                'Save the table
                mDesignTimeComponent.SetComponentProperty("StorageTableName", TableTextbox.Text)

            Else
                ' Leaving database mode removes every runtime connection, so no connection binding
                ' stays behind in text or variable mode.
                If mMetaData.RuntimeConnectionCollection.Count > 0 Then
                    mMetaData.RuntimeConnectionCollection.RemoveAll()
                End If

                '   Save properties
                mDesignTimeComponent.SetComponentProperty("KeySeedSource", SeedRadioGroup.EditValue)

                If SeedRadioGroup.EditValue.ToString = "Variable" Then
                    ' Stores the selected combo box item itself, which LoadSavedProperties later
                    ' matches back to an item.
                    mDesignTimeComponent.SetComponentProperty("KeySeed", SeedVariableComboBox.SelectedItem)
                Else
                    mDesignTimeComponent.SetComponentProperty("KeySeed", SeedTextbox.Text)
                End If

            End If
            ' The increment is written in both modes, because both ValidateForm branches require
            ' it.
            mDesignTimeComponent.SetComponentProperty("KeyIncrementSource", IncrementRadioGroup.EditValue)

            If IncrementRadioGroup.EditValue.ToString = "Variable" Then
                mDesignTimeComponent.SetComponentProperty("KeyIncrement", IncrementVariableCombobox.SelectedItem)
            Else
                mDesignTimeComponent.SetComponentProperty("KeyIncrement", IncrementTextbox.Text)
            End If

            ' These three are saved in every mode. The reset checkbox is disabled in mode 1 but
            ' its checked state is still written.
            mDesignTimeComponent.SetComponentProperty("MaxValue", MaxValueEdit.EditValue)
            mDesignTimeComponent.SetComponentProperty("CycleValue", CycleValueCheckbox.Checked)
            mDesignTimeComponent.SetComponentProperty("ResetSeedValueAfterRun", ResetSeedValueCheckbox.Checked)

            '   Reinitialize the metadata
            mDesignTimeComponent.ReinitializeMetaData()

            '   Set the dialog result
            Me.DialogResult = Windows.Forms.DialogResult.OK

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try

    End Sub

    ''' <summary>
    ''' Fills the header labels and loads the icon from the project resources by key.
    ''' </summary>
    Private Sub SurrogateKeyTransformForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            TaskNameLabel.Text = "Surrogate Key Transform"
            TaskDescriptionLabel.Text = "Adds a unique key to each row in the transform"
            IconPictureBox.Image = CType(My.Resources.ResourceManager.GetObject("SurrogateKey_small"), System.Drawing.Image)
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Copies each stored custom property into its control. A missing property or a Nothing value
    ''' leaves the control's default in place. Each source radio group is set before the value is
    ''' placed, because the value goes to the combo box or the textbox depending on that source.
    ''' </summary>
    Private Sub LoadSavedProperties()
        Dim myProperty As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSCustomProperty100 = Nothing
        Dim myIncrement As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSCustomProperty100 = Nothing
        Dim myIncrementSource As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSCustomProperty100 = Nothing
        Dim mySeed As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSCustomProperty100 = Nothing
        Dim mySeedSource As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSCustomProperty100 = Nothing
        Dim myMaxValue As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSCustomProperty100 = Nothing
        Dim myCycle As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSCustomProperty100 = Nothing
        Dim myResetSeedValue As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSCustomProperty100 = Nothing

        '   KeyColumnName
        myProperty = mMetaData.CustomPropertyCollection("KeyColumnName")
        If Not myProperty Is Nothing AndAlso Not myProperty.Value Is Nothing Then
            OutputColumnName.Text = myProperty.Value.ToString
        End If

        '   Execution Mode
        myProperty = mMetaData.CustomPropertyCollection("ExecutionMode")
        If Not myProperty Is Nothing Then
            ' Setting EditValue raises CounterOptionRadioGroup_EditValueChanged. In mode 2 that
            ' writes the default table name, and the stored name below then overwrites it.
            CounterOptionRadioGroup.EditValue = CInt(myProperty.Value)
            If CInt(CounterOptionRadioGroup.EditValue) = 2 Then
                ' Loads the list again with the ID of the manager bound to the
                ' "StorageConnectionName" runtime connection, so that manager is preselected.
                LoadDBConnectionManagersIntoCombobox(Me.ConnectionManagerCombobox, mConnections, GetConnectionManagerID("StorageConnectionName", mMetaData))

                Dim tableNameProperty As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSCustomProperty100 = mMetaData.CustomPropertyCollection("StorageTableName")
                If Not tableNameProperty Is Nothing AndAlso Not tableNameProperty.Value Is Nothing Then
                    TableTextbox.Text = tableNameProperty.Value.ToString
                End If
            End If
        End If

        '   KeyIncrement
        myIncrement = mMetaData.CustomPropertyCollection("KeyIncrement")
        If Not myIncrement Is Nothing AndAlso Not myIncrement.Value Is Nothing Then
            ' The popup editor shows the stored increment as its display text, whatever its
            ' source.
            IncrementPopupContainerEdit.EditValue = myIncrement.Value
        End If

        '   Increment Source
        myIncrementSource = mMetaData.CustomPropertyCollection("KeyIncrementSource")
        If Not myIncrementSource Is Nothing AndAlso Not myIncrementSource.Value Is Nothing Then
            ' Without a stored source the increment defaults to "Text". Setting the radio group
            ' also switches which input control is visible.
            IncrementRadioGroup.EditValue = myIncrementSource.Value
        Else
            IncrementRadioGroup.EditValue = "Text"
        End If

        '   Increment Variable
        If Not myIncrement Is Nothing AndAlso Not myIncrement.Value Is Nothing AndAlso IncrementRadioGroup.EditValue.ToString = "Variable" Then
            IncrementVariableCombobox.SelectedItem = myIncrement.Value
        ElseIf Not myIncrement Is Nothing AndAlso Not myIncrement.Value Is Nothing Then
            IncrementTextbox.Text = myIncrement.Value.ToString
        End If


        '   KeySeed
        mySeed = mMetaData.CustomPropertyCollection("KeySeed")
        If Not mySeed Is Nothing AndAlso Not mySeed.Value Is Nothing Then
            SeedPopupContainerEdit.EditValue = mySeed.Value
        End If

        '   Key Seed Source
        mySeedSource = mMetaData.CustomPropertyCollection("KeySeedSource")
        If Not mySeedSource Is Nothing AndAlso Not mySeedSource.Value Is Nothing Then
            SeedRadioGroup.EditValue = mySeedSource.Value
        Else
            ' Without a stored seed source the seed defaults to "Text", just as the increment
            ' does.
            SeedRadioGroup.EditValue = "Text"
        End If

        '   Seed Variables
        If Not mySeed Is Nothing AndAlso Not mySeed.Value Is Nothing AndAlso SeedRadioGroup.EditValue.ToString = "Variable" Then
            SeedVariableComboBox.SelectedItem = mySeed.Value
        ElseIf Not mySeed Is Nothing AndAlso Not mySeed.Value Is Nothing Then
            SeedTextbox.Text = mySeed.Value.ToString
        End If

        '   MaxValue
        myMaxValue = mMetaData.CustomPropertyCollection("MaxValue")
        If Not myMaxValue Is Nothing AndAlso Not myMaxValue.Value Is Nothing Then
            ' The stored value is converted to Int64 before it is given to the editor, the same
            ' type that ValidateForm reads back.
            MaxValueEdit.EditValue = Convert.ToInt64(myMaxValue.Value)
        End If

        '   Cycle Value
        myCycle = mMetaData.CustomPropertyCollection("CycleValue")
        If Not myCycle Is Nothing AndAlso Not myCycle.Value Is Nothing Then
            ' Convert.ToBoolean accepts a stored Boolean or a convertible value such as the
            ' strings "True" and "False".
            CycleValueCheckbox.Checked = Convert.ToBoolean(myCycle.Value)
        End If

        '   Reset Seed Value
        myResetSeedValue = mMetaData.CustomPropertyCollection("ResetSeedValueAfterRun")
        If Not myResetSeedValue Is Nothing AndAlso Not myResetSeedValue.Value Is Nothing Then
            ResetSeedValueCheckbox.Checked = Convert.ToBoolean(myResetSeedValue.Value)
        End If

    End Sub

    ''' <summary>
    ''' Runs when the seed popup is about to close. Setting e.Cancel keeps the popup open until a
    ''' seed is given. The whole check is skipped while a cancel button is restoring the old values.
    ''' </summary>
    Private Sub SeedPopupContainerEdit_QueryCloseUp(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles SeedPopupContainerEdit.QueryCloseUp
        If mCancelClicked = False Then
            '   Still need to check if the field is empty.
            If SeedRadioGroup.EditValue.ToString = "Text" Then
                If SeedTextbox.Text.Trim.Length = 0 Then
                    MessageHandler.ShowMessage("Please enter the Seed.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                    e.Cancel = True
                    Exit Sub
                End If
            Else
                If SeedVariableComboBox.SelectedItem Is Nothing OrElse SeedVariableComboBox.SelectedItem.ToString = SelectNewVariable Then
                    MessageHandler.ShowMessage("Please select the variable to be used for the Seed.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                    e.Cancel = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies the typed text or the selected variable into the popup editor's display value, then
    ''' closes the popup. Closing raises QueryCloseUp, which can still keep the popup open.
    ''' </summary>
    Private Sub IncrementPopupOKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IncrementPopupOKButton.Click
        Try

            If IncrementRadioGroup.EditValue.ToString = "Text" Then
                IncrementPopupContainerEdit.EditValue = IncrementTextbox.Text
            Else
                IncrementPopupContainerEdit.EditValue = IncrementVariableCombobox.SelectedItem
            End If
            ClosePopup(IncrementPopupContainer)
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Cancels the popup of the editor that owns the container, and does nothing when no editor
    ''' owns it.
    ''' </summary>
    Private Sub CancelPopup(ByVal popupContainer As DevExpress.XtraEditors.PopupContainerControl)
        If popupContainer.OwnerEdit IsNot Nothing Then
            DirectCast(popupContainer.OwnerEdit, DevExpress.XtraEditors.PopupBaseEdit).CancelPopup()
        End If
    End Sub

    ''' <summary>
    ''' Closes the owning editor's popup as accepted, which raises QueryCloseUp. It does nothing
    ''' when no editor owns the container.
    ''' </summary>
    Private Sub ClosePopup(ByVal popupContainer As DevExpress.XtraEditors.PopupContainerControl)
        If popupContainer.OwnerEdit IsNot Nothing Then
            DirectCast(popupContainer.OwnerEdit, DevExpress.XtraEditors.PopupBaseEdit).ClosePopup()
        End If
    End Sub


    ''' <summary>
    ''' Restores the snapshot taken in QueryPopUp. The flag is set around ClosePopup so that
    ''' QueryCloseUp accepts the restored values, and it is cleared on both paths so later closes
    ''' are checked again.
    ''' </summary>
    Private Sub IncrementPopupCancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IncrementPopupCancelButton.Click
        Try
            mCancelClicked = True
            ' Restoring the radio group first raises its EditValueChanged handler, so the matching
            ' input control is visible before its value is put back.
            IncrementRadioGroup.EditValue = mPreviousTypeSelection
            If IncrementRadioGroup.EditValue.ToString = "Variable" Then
                IncrementVariableCombobox.SelectedItem = mPreviousText
            Else
                IncrementTextbox.Text = mPreviousText
            End If
            ClosePopup(IncrementPopupContainer)
            mCancelClicked = False
        Catch ex As Exception
            mCancelClicked = False
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Works the same way as the increment OK button, for the seed controls and the seed popup.
    ''' </summary>
    Private Sub SeedPopupOkButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SeedPopupOkButton.Click
        Try
            If SeedRadioGroup.EditValue.ToString = "Text" Then
                SeedPopupContainerEdit.EditValue = SeedTextbox.Text
            Else
                SeedPopupContainerEdit.EditValue = SeedVariableComboBox.SelectedItem
            End If
            ClosePopup(SeedPopupContainer)
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Works like the increment cancel button and uses the same shared snapshot fields, which the
    ''' seed popup's QueryPopUp filled.
    ''' </summary>
    Private Sub SeedPopupCancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SeedPopupCancelButton.Click

        Try
            mCancelClicked = True
            SeedRadioGroup.EditValue = mPreviousTypeSelection
            If SeedRadioGroup.EditValue.ToString = "Variable" Then
                SeedVariableComboBox.SelectedItem = mPreviousText
            Else
                SeedTextbox.Text = mPreviousText
            End If
            ClosePopup(SeedPopupContainer)
            mCancelClicked = False
        Catch ex As Exception
            mCancelClicked = False
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Exactly one of the textbox and the combo box is visible at a time. Both keep their values,
    ''' and Save reads whichever one the radio group selects.
    ''' </summary>
    Private Sub IncrementRadioGroup_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles IncrementRadioGroup.EditValueChanged
        Try
            If IncrementRadioGroup.EditValue.ToString = "Variable" Then
                IncrementTextbox.Visible = False
                IncrementVariableCombobox.Visible = True
            Else
                IncrementTextbox.Visible = True
                IncrementVariableCombobox.Visible = False
            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Switches the seed input controls the same way the increment handler does.
    ''' </summary>
    Private Sub SeedRadioGroup_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SeedRadioGroup.EditValueChanged
        Try
            If SeedRadioGroup.EditValue.ToString = "Variable" Then
                SeedTextbox.Visible = False
                SeedVariableComboBox.Visible = True
            Else
                SeedTextbox.Visible = True
                SeedVariableComboBox.Visible = False
            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Applies the same close rules as the seed popup, but inside a Try, so an error is shown and
    ''' the popup closes.
    ''' </summary>
    Private Sub IncrementPopupContainerEdit_QueryCloseUp(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles IncrementPopupContainerEdit.QueryCloseUp
        Try
            If mCancelClicked = False Then
                '   Still need to check if the field is empty.
                If IncrementRadioGroup.EditValue.ToString = "Text" Then
                    If IncrementTextbox.Text.Trim.Length = 0 Then
                        MessageHandler.ShowMessage("Please enter the increment.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                        e.Cancel = True
                        Exit Sub
                    End If
                Else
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
    ''' The z-order is put back only after HandleVariableSelection returns, which is after any
    ''' new-variable dialog has closed.
    ''' </summary>
    Private Sub IncrementVariableCombobox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IncrementVariableCombobox.SelectedIndexChanged

        '   Hack attack to get around DXperience bug. Send the popup container behind the owner.
        IncrementPopupContainer.SendToBack()
        HandleVariableSelection(IncrementVariableCombobox)
        IncrementPopupContainer.BringToFront()
    End Sub

    Private Sub SeedVariableComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SeedVariableComboBox.SelectedIndexChanged
        '   Hack attack to get around DXperience bug. Send the popup container behind the owner.
        Dim i As Integer
        ' Runs six times (0 through 5), pushing both the popup container and the combo box to the
        ' back before the selection is handled. Both are brought to the front afterwards.
        For i = 0 To 5
            SeedPopupContainer.SendToBack()
            SeedVariableComboBox.SendToBack()
        Next
        HandleVariableSelection(SeedVariableComboBox)
        SeedPopupContainer.BringToFront()
        SeedVariableComboBox.BringToFront()
    End Sub

    ''' <summary>
    ''' Acts only on the CreateNewVariable entry. Any other item, and an empty selection, leaves the
    ''' combo box as it is.
    ''' </summary>
    Private Sub HandleVariableSelection(ByVal comboBox As DevExpress.XtraEditors.ComboBoxEdit)
        Try

            '   Check if the combobox selected item is null
            If comboBox.SelectedItem Is Nothing Then Exit Sub

            '   Check if the user selected NEW
            If comboBox.SelectedItem.ToString = CreateNewVariable Then

                '   Get a variable
                Dim container As Microsoft.SqlServer.Dts.Runtime.DtsContainer = Nothing
                ' Wraps the combo box's window handle so that the new-variable dialog is owned by
                ' the combo box.
                Dim ownerForm As SurrogateKeyTransformForm.WindowWrapper = New SurrogateKeyTransformForm.WindowWrapper(comboBox.Handle)
                ' Asks the variable service to prompt for a new Int32 variable in the "User"
                ' namespace with the suggested name "NewVariable", passing no container. If the
                ' service cannot be found, the call fails and the Catch shows the error.
                Dim myVariable As Microsoft.SqlServer.Dts.Runtime.Variable = (TryCast(mServiceProvider.GetService(GetType(Microsoft.SqlServer.Dts.Runtime.Design.IDtsVariableService)), Microsoft.SqlServer.Dts.Runtime.Design.IDtsVariableService)).PromptAndCreateVariable(ownerForm, container, "NewVariable", "User", GetType(Int32))

                '  Put the new variable in the combo if one was added/selected.
                If Not myVariable Is Nothing Then
                    ' Reloads the list and passes the new variable's name as the item to select.
                    LoadVariablesIntoComboBox(mVariables, comboBox, GetIntTypeCodes, myVariable.Name)
                Else
                    ' If the prompt was cancelled, the first item is selected instead, so the
                    ' "create new" entry does not stay selected.
                    comboBox.SelectedIndex = 0
                End If

            End If

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try

    End Sub

    ''' <summary>
    ''' Records the source and the current text or variable name before the increment popup opens,
    ''' so the cancel button can put them back.
    ''' </summary>
    Private Sub IncrementPopupContainerEdit_QueryPopUp(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles IncrementPopupContainerEdit.QueryPopUp
        Try
            mPreviousTypeSelection = IncrementRadioGroup.EditValue.ToString
            If mPreviousTypeSelection = "Variable" Then
                mPreviousText = IncrementVariableCombobox.SelectedItem.ToString
            Else
                mPreviousText = IncrementTextbox.Text
            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub


    ''' <summary>
    ''' Takes the same snapshot for the seed popup, overwriting whatever the increment popup stored.
    ''' </summary>
    Private Sub SeedPopupContainerEdit_QueryPopUp(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles SeedPopupContainerEdit.QueryPopUp
        Try
            mPreviousTypeSelection = SeedRadioGroup.EditValue.ToString
            If mPreviousTypeSelection = "Variable" Then
                mPreviousText = SeedVariableComboBox.SelectedItem.ToString
            Else
                mPreviousText = SeedTextbox.Text
            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub


    ''' <summary>
    ''' Keeps focus in the increment textbox until the text is a nonzero Int32. "0" shows a message,
    ''' while "1.5" or "abc" is refused silently. Negative values pass here, and ValidateForm
    ''' rejects them only in database mode.
    ''' </summary>
    Private Sub IncrementTextbox_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles IncrementTextbox.Validating
        Try
            Dim increment As Integer = 0
            If Not Integer.TryParse(IncrementTextbox.Text, increment) Then
                e.Cancel = True
            ElseIf increment = 0 Then
                MessageHandler.ShowErrorMessage("Increment cannot be 0.", "Error", Nothing, False)
                e.Cancel = True
            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
            e.Cancel = True
        End Try
    End Sub


    ''' <summary>
    ''' Any Int32 is accepted as the seed, including 0 and negatives. Text outside the Int32 range,
    ''' such as "3000000000", fails the parse and holds focus.
    ''' </summary>
    Private Sub SeedTextbox_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles SeedTextbox.Validating
        Try
            Dim seed As Integer = 0
            If Not Integer.TryParse(SeedTextbox.Text, seed) Then
                e.Cancel = True
            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
            e.Cancel = True
        End Try

    End Sub

    ''' <summary>
    ''' Mode 1 disables the database controls. Any other value enables them and overwrites the table
    ''' name with the default, so a name typed before switching to mode 1 and back is replaced.
    ''' </summary>
    Private Sub CounterOptionRadioGroup_EditValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CounterOptionRadioGroup.EditValueChanged
        Try
            If CInt(CounterOptionRadioGroup.EditValue) = 1 Then
                ConnectionManagerCombobox.Enabled = False
                TableTextbox.Enabled = False
                CreateTableButton.Enabled = False
                DatabaseOptionsGroupbox.Enabled = False
                ResetSeedValueCheckbox.Enabled = False
            Else
                ConnectionManagerCombobox.Enabled = True
                TableTextbox.Enabled = True
                CreateTableButton.Enabled = True
                TableTextbox.Text = "dbo.SSISOpsSurrogateKey"
                DatabaseOptionsGroupbox.Enabled = True
                ResetSeedValueCheckbox.Enabled = True
            End If
        Catch ex As Exception
            '   Don't want to do anything here since that will be handled in the SaveButton_Click
        End Try
    End Sub

    ''' <summary>
    ''' Adapts a raw window handle to IWin32Window so it can be passed as the owner of a design-time
    ''' dialog.
    ''' </summary>
    Private Class WindowWrapper
        Implements System.Windows.Forms.IWin32Window

        Public Sub New(ByVal handle As IntPtr)
            mHandle = handle
        End Sub

        Private mHandle As IntPtr
        ReadOnly Property Handle() As IntPtr Implements System.Windows.Forms.IWin32Window.Handle
            Get
                Return mHandle
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Resolves the manager from the text shown in the combo box, looking it up again on every
    ''' call.
    ''' </summary>
    Private Function GetSelectedConnectionManager() As Microsoft.SqlServer.Dts.Runtime.ConnectionManager
        Return GetConnectionManagerByName(ConnectionManagerCombobox.SelectedItem.ToString, mConnections)
    End Function

    ''' <summary>
    ''' Builds a script for the counter table, shows it for confirmation, and runs it only if the
    ''' user answers Yes. The two "create new" entries are refused before any connection is made.
    ''' </summary>
    Private Sub CreateTableButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CreateTableButton.Click
        Try
            If ConnectionManagerCombobox.EditValue Is Nothing OrElse ConnectionManagerCombobox.SelectedItem.ToString = "<Create New ADO.net Connection>" OrElse ConnectionManagerCombobox.SelectedItem.ToString = "<Create New OLEDB Connection>" Then
                MessageHandler.ShowMessage("Please choose a connection manager", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                Exit Sub
            End If

            ' The normalized full name fills the CREATE statements, and the bare table name is
            ' used to build the constraint and index names.
            Dim tName As String = SharedMethods.FixTableName(TableTextbox.Text)
            Dim tableOnly As String = SharedMethods.GetJustTableName(tName)

            Dim request As DbConnection = GetConnectionFromConnectionManager(GetSelectedConnectionManager)

            ' {0} is the full name and {1} the bare name. For a bare name of Keys the script
            ' creates constraint PK_Keys and index IX_Keys. It defines an identity ID primary key,
            ' a bigint CurrentValue and an indexed varchar(50) RowIdentifier.
            Dim table As String = "CREATE TABLE {0}" & vbCrLf & "(ID int IDENTITY(1,1) NOT NULL, " & vbCrLf & "CurrentValue bigint NOT NULL, " & vbCrLf & "RowIdentifier varchar(50) NOT NULL," & vbCrLf & "CONSTRAINT [PK_{1}] PRIMARY KEY CLUSTERED (ID ASC) " & vbCrLf & ") ON [PRIMARY]" & vbCrLf & vbCrLf & "CREATE NONCLUSTERED INDEX [IX_{1}] ON {0}(RowIdentifier)"

            ' When no connection is returned, nothing is shown or run. Errors from getting the
            ' connection, including the version check, reach the outer Catch.
            If Not request Is Nothing AndAlso MessageBox.Show("About to execute the following script: " & vbCrLf & vbCrLf & String.Format(table, tName, tableOnly) & vbCrLf & vbCrLf & "Are you sure you want to run this script?", "Create Table?", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                Try
                    table = String.Format(table, tName, tableOnly)
                    Dim command As DbCommand = SharedMethods.GetCommand(GetSelectedConnectionManager, table, request, 0)
                    If request.State = ConnectionState.Closed Then
                        request.Open()
                    End If

                    ' ExecuteScalar runs both DDL statements in one batch, and its result is
                    ' ignored.
                    command.ExecuteScalar()
                    request.Close()
                    MessageBox.Show(String.Format("Table '{0}' created!", tableOnly))
                Catch ex As Exception
                    MessageBox.Show("Could not create table: " & ex.Message)
                Finally
                    ' Closes the connection if the script failed while it was open.
                    If request.State = ConnectionState.Open Then
                        request.Close()
                    End If
                End Try
            End If

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error Occurred", Nothing, False)
        End Try
    End Sub


    ''' <summary>
    ''' Chooses how to get the connection from the manager's CreationName: any name containing "ADO"
    ''' goes through the ADO.NET wrapper, and all others are treated as OLE DB. A Nothing manager
    ''' returns Nothing, and a connection that cannot be obtained throws. The connection is returned
    ''' closed whenever the version check runs.
    ''' </summary>
    Protected Function GetConnectionFromConnectionManager(ByVal manager As Microsoft.SqlServer.Dts.Runtime.ConnectionManager, Optional ByVal checkSqlVersion As Boolean = True) As DbConnection
        ' The lowest major server version accepted by the check below.
        Dim MinimumVersion As Byte = 9 'SQL 2005

        If manager Is Nothing Then Return Nothing

        Dim connection As DbConnection = Nothing

        If manager.CreationName.Contains("ADO") Then

            connection = TryCast(TryCast(manager.InnerObject, Microsoft.SqlServer.Dts.Runtime.Wrapper.ConnectionManagerAdoNet).AcquireConnection(Nothing), DbConnection)
        Else
            ' DirectCast throws when the inner object is not that interface or does not yield an
            ' OleDbConnection, and callers catch and report the error.
            connection = DirectCast(DirectCast(manager.InnerObject, Microsoft.SqlServer.Dts.Runtime.Wrapper.IDTSConnectionManagerDatabaseParameters100).GetConnectionForSchema(), OleDbConnection)
        End If


        If connection Is Nothing Then
            Throw New Exception(String.Format("Could not open connection using the {0} connection manager", manager.Name))
        ElseIf checkSqlVersion Then
            ' The product version is read as a string such as "major.minor.build".
            Dim command As DbCommand = SharedMethods.GetCommand(manager, "select SERVERPROPERTY('productversion') as ProductVersion", connection, 0)

            If connection.State = ConnectionState.Closed Then
                connection.Open()
            End If

            Dim result As Object = command.ExecuteScalar()

            ' The connection is closed before the check, so callers open it again themselves.
            connection.Close()
            ' The major version is the text before the first dot. For example "10.50.1600.1" gives
            ' 10 and passes, and "8.00.2039" gives 8 and throws. A Nothing result skips the check.
            If Not result Is Nothing AndAlso Convert.ToByte(result.ToString.Substring(0, result.ToString.IndexOf("."))) < MinimumVersion Then
                Throw New Exception("The minimum version of SQL Server required to run Surrogate Transform is SQL Server 2005.")
            End If

        End If

        Return connection

    End Function

    ''' <summary>
    ''' Handles the two "create new" entries by asking the connection service to create a manager.
    ''' The SelectConnectionManager placeholder and ordinary managers need no action.
    ''' </summary>
    Private Sub ConnectionManagerCombobox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ConnectionManagerCombobox.SelectedIndexChanged
        Try

            '   Check if the combobox selected item is null
            If ConnectionManagerCombobox.SelectedItem.ToString = SelectConnectionManager Then Exit Sub

            '   Check if the user selected CREATE NEW
            If ConnectionManagerCombobox.SelectedItem.ToString = "<Create New ADO.net Connection>" OrElse ConnectionManagerCombobox.SelectedItem.ToString = "<Create New OLEDB Connection>" Then

                Dim dtsConnectionService As Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService = TryCast(mServiceProvider.GetService(GetType(Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService)), Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService)
                If Not dtsConnectionService Is Nothing Then
                    Dim connectionType As ArrayList = Nothing
                    If ConnectionManagerCombobox.SelectedItem.ToString = "<Create New ADO.net Connection>" Then
                        ' The entry chosen decides the type string passed to the service,
                        ' "ADO.NET:SQL" or "OLEDB".
                        connectionType = dtsConnectionService.CreateConnection("ADO.NET:SQL")
                    Else
                        connectionType = dtsConnectionService.CreateConnection("OLEDB")
                    End If

                    ' Only the first returned manager is used. An empty or Nothing result puts the
                    ' selection back on the first item.
                    If Not connectionType Is Nothing AndAlso connectionType.Count > 0 Then
                        Dim myConnection As Microsoft.SqlServer.Dts.Runtime.ConnectionManager = TryCast(connectionType(0), Microsoft.SqlServer.Dts.Runtime.ConnectionManager)

                        If Not myConnection Is Nothing Then
                            LoadDBConnectionManagersIntoCombobox(ConnectionManagerCombobox, mConnections, myConnection.ID)
                        Else
                            ' A first element that is not a ConnectionManager reloads the list
                            ' with no selection.
                            LoadDBConnectionManagersIntoCombobox(ConnectionManagerCombobox, mConnections, String.Empty)
                        End If
                    Else
                        ConnectionManagerCombobox.SelectedIndex = 0
                    End If
                End If
            End If

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
        End Try
    End Sub

#End Region

End Class
End Namespace
