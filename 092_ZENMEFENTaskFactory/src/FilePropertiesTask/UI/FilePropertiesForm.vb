' Provides the editor dialog for a task that reads file properties. The user chooses whether the
' file path comes from a package variable or a file connection manager, picks that source, and
' maps each file property to a user variable of matching type in a property grid. On load,
' LoadPackageProperties restores saved task properties into the two combo boxes, and their
' selection handlers refill the source list and rebuild the grid object through LoadTaskValues.
' Grid drop-downs read shared lists on the Properties_* types, which
' BindPropertyGridDropDownsToVariables must fill before the grid object is set. OK validates, then
' SaveTaskValues writes both combos and every grid value back to the task host under File_* names,
' while Cancel and load failures write nothing.
Imports System.Collections.Generic
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Runtime.Design
Imports Microsoft.DataWarehouse.Interfaces
Imports ZENMEFEN.TaskFactory.FilePropertiesTask.UI
Imports System.Windows.Forms
Imports System.Text.RegularExpressions

    Namespace FilePropertiesTask.UI
    
    Partial Public Class FilePropertiesForm
        Inherits BaseForm

#Region " Constants & Members"

        ''' <summary>
        ''' Set to 1 once the connection list has been loaded for 'Connection Manager', so further
        ''' SelectedIndexChanged events for the same choice don't reload it; choosing any other
        ''' source type resets it to 0.
        ''' </summary>
        Private count As Integer = 0
        ''' <summary>
        ''' Set to 1 while the new connection manager dialog is in progress; reloading the list
        ''' inside that branch raises the handler again, and this counter keeps a second dialog from
        ''' opening until an ordinary item resets it to 0.
        ''' </summary>
        Private countFile As Integer = 0

        ''' <summary>
        ''' Task being edited; every persisted setting is read and written on it through
        ''' SharedMethods, and its variables feed all drop-downs.
        ''' </summary>
        Private _taskHost As TaskHost
        ''' <summary>
        ''' Assigned from _taskHost in LoadTaskValues and used there to read the saved File_FileName
        ''' property.
        ''' </summary>
        Dim taskHostValue As TaskHost
        ''' <summary>
        ''' Package connections scanned for file connection managers and used to turn a chosen
        ''' connection manager name into its connection string.
        ''' </summary>
        Private _connections As Connections
        Private _serviceProvider As IServiceProvider

        ''' <summary>
        ''' Command entries placed in the drop-downs; the selection handlers compare the selected
        ''' text against these exact strings, so changing one changes which item opens a dialog.
        ''' </summary>
        Private Const COMMAND_NEW_CONNECTION_MANAGER As String = "<Create New Connection Manager...>"
        Private Const COMMAND_NEW_VARIABLE As String = "<Create New Variable...>"
        Private Const COMMAND_SELECT As String = "<Select>"

        ''' <summary>
        ''' Format of the placeholder a grid drop-down may show when no variables of a type exist;
        ''' FilterOutDefaultPropertyGridDropDownMessage turns it into a pattern so such text is
        ''' stored as empty, not as a variable name.
        ''' </summary>
        Private Const DEFAULT_PROPERTIES_GRID_DROP_DOWN_VALUE As String = "No {0} variables exist"

#End Region

#Region " Properties "

        Private _connectionString As String = String.Empty

        ''' <summary>
        ''' Receives each listed file connection through AddConnectionToPackage when the connection
        ''' list is built.
        ''' </summary>
        Private _connectionService As Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService

        ''' <summary>
        ''' Owner window passed to the variable creation dialogs.
        ''' </summary>
        Private parentWindow As System.Windows.Forms.IWin32Window
        ''' <summary>
        ''' Container that new variables are created in; set to the task host, so variables made
        ''' from this dialog are scoped to it.
        ''' </summary>
        Private variableContainer As DtsContainer

        Dim vars As Microsoft.SqlServer.Dts.Runtime.Variables
        ''' <summary>
        ''' Variable service used by the property grid's new variable command; replaced from the
        ''' service provider when the new variable command in the source list is used.
        ''' </summary>
        Dim _dtsVariableService As Microsoft.SqlServer.Dts.Runtime.Design.IDtsVariableService
        Private vd As Microsoft.SqlServer.Dts.Runtime.VariableDispenser

        ''' <summary>
        ''' Read by BaseForm; the setter stores nothing, so the getter returns True whatever is
        ''' assigned.
        ''' </summary>
        Protected Overrides Property IsFreeTask() As Boolean
            Get
                Return True
            End Get
            Set(ByVal value As Boolean)
            End Set
        End Property

        ''' <summary>
        ''' Help topic key handed to BaseForm; the setter stores nothing.
        ''' </summary>
        Protected Overrides Property HelpLinkURL() As String
            Get
                Return "taskfactory-help-fileproperties"
            End Get
            Set(ByVal value As String)
            End Set
        End Property

#End Region

#Region " Constructor "

        ''' <summary>
        ''' Builds the skinned form and its controls without a task host, connections or services.
        ''' </summary>
        Public Sub New()

            ' Skin setup is cosmetic, so any failure here is swallowed and the form is still
            ' built.
            Try

                Dim msc As DevExpress.LookAndFeel.UserLookAndFeel = DevExpress.LookAndFeel.UserLookAndFeel.Default
                msc.SkinName = "Black"

                DevExpress.Skins.SkinManager.EnableFormSkins()
                DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()

            Catch ex As Exception

            End Try

            Try
                Me.IsFreeTask = False
                Me.InitializeComponent()

            Catch ex As Exception
                ' Only the message text is shown; the form is still returned to the caller.
                MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
            End Try

        End Sub 'New

        ''' <summary>
        ''' Keeps the task host, connections and services that every later load, list and save step
        ''' reads.
        ''' </summary>
        Public Sub New(ByVal taskHost As TaskHost, ByVal connections As Connections, ByVal serviceProvider As IServiceProvider, ByVal connectionService As Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService, ByVal variableService As Microsoft.SqlServer.Dts.Runtime.Design.IDtsVariableService)

            Try

                Dim msc As DevExpress.LookAndFeel.UserLookAndFeel = DevExpress.LookAndFeel.UserLookAndFeel.Default
                msc.SkinName = "Black"

                DevExpress.Skins.SkinManager.EnableFormSkins()
                DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()

            Catch ex As Exception

            End Try

            ' InitializeComponent must run before IntializeControls, because the handlers are
            ' attached to controls it creates; a failure is shown but the constructor still
            ' completes.
            Try
                Me.IsFreeTask = False
                Me.InitializeComponent()
                IntializeControls()

                _taskHost = taskHost
                ' The task host doubles as the container that new variables are created in.
                variableContainer = taskHost
                _connections = connections
                _serviceProvider = serviceProvider
                _connectionService = connectionService
                _dtsVariableService = variableService

            Catch ex As Exception
                MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
            End Try

        End Sub

#End Region

#Region " Form Events "

        ''' <summary>
        ''' cboFileConnectionManager has no Handles clause, so its selection handler runs only after
        ''' this method attaches it.
        ''' </summary>
        Private Sub IntializeControls()

            AddHandler Me.cboSourcePathVariable.SelectedIndexChanged, AddressOf Me.cboSourcePathVariable_SelectedIndexChanged
            AddHandler Me.cboFileConnectionManager.SelectedIndexChanged, AddressOf Me.cboFileConnectionManager_SelectedIndexChanged

        End Sub

        ''' <summary>
        ''' This event loads all the package values and binds the tasks properties to the property values 
        ''' that were saved in the package on the last execution.
        ''' </summary>
        Private Sub FileProperties_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

            ' Saved values are loaded before the header text is set; any failure shows the message
            ' and closes the dialog as cancelled, so nothing is written to the task.
            Try
                LoadToolTips()
                LoadPackageProperties()

                Me.TaskNameLabel.Text = "File Properties Task"
                Me.TaskDescriptionLabel.Text = "Configure the properties below to read the properties of a file"
                ' The icon is looked up by resource name; a missing resource yields Nothing and
                ' leaves the picture empty.
                Me.IconPictureBox.Image = CType(My.Resources.ResourceManager.GetObject("FilePropertiesTask_small"), System.Drawing.Image)

            Catch ex As Exception
                MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
                CloseForm()
            End Try

        End Sub

        ''' <summary>
        ''' Ends the dialog as cancelled after locking its inputs; the form is hidden, not disposed.
        ''' </summary>
        Private Sub CloseForm()
            DisableFormControls()
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Hide()
        End Sub

        ''' <summary>
        ''' Only top-level controls are visited; buttons stay enabled so the dialog can still be
        ''' dismissed while every other input is locked.
        ''' </summary>
        Private Sub DisableFormControls()
            For Each c As Control In Me.Controls
                If TypeOf (c) Is System.Windows.Forms.Button Then
                    c.Enabled = True
                Else
                    c.Enabled = False
                End If
            Next
        End Sub

        ''' <summary>
        ''' Loads the package values and binds the tasks properties to the property values 
        '''   that were saved in the package on the last execution.
        ''' </summary>
        Private Sub LoadPackageProperties()

            ' Load selection of the source path drop down ("Variable" or "Connection Manager").
            If SharedMethods.GetProperty(_taskHost, "SelectedSourceType").ToString.Length > 0 Then
                ' Selecting the saved source type raises this combo's SelectedIndexChanged, which
                ' refills cboFileConnectionManager with variables or connections; this must happen
                ' before the saved name below is selected, or that name wouldn't be in the list
                ' yet.
                cboSourcePathVariable.SelectedItem = SharedMethods.GetProperty(_taskHost, "SelectedSourceType").ToString
            End If

            ' Load check status of the stop package execution checkbox.
            If SharedMethods.GetProperty(_taskHost, "StopExecutionOnError").ToString.Length > 0 Then
                ' Convert.ToBoolean accepts a stored Boolean or text such as 'True'; other text
                ' throws, which FileProperties_Load reports before closing the form.
                chkStopPackageExecution.Checked = Convert.ToBoolean(SharedMethods.GetProperty(_taskHost, "StopExecutionOnError"))
            End If

            ' Load selection of the source path connection manager or variable
            If SharedMethods.GetProperty(_taskHost, "SelectedVariableOrConnectionManager").ToString.Length > 0 Then
                ' Selecting the saved name raises the second combo's handler, which builds the
                ' property grid and fills it from the saved File_* values.
                cboFileConnectionManager.SelectedItem = SharedMethods.GetProperty(_taskHost, "SelectedVariableOrConnectionManager")
            End If

            ' The property grid properties are set below in the 'SetSelectedVariablesOnPropertiesGrid' method.

        End Sub

        Private Sub LoadToolTips()

            ' Loading help text into tool tip
            toolTip1.SetToolTip(Me.cboSourcePathVariable, "If the path of the file is the value of a DTS package variable, select 'Variable'. If the path of the file is the connection string of a connection manager, select 'Connection Manager'.")

        End Sub

        Private Sub btnNew_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        End Sub

        ''' <summary>
        ''' Rebuilds cboFileConnectionManager as '&lt;Select&gt;', the new connection command, then
        ''' each connection whose creation name contains FILE, and finally selects the requested
        ''' name or '&lt;Select&gt;'.
        ''' </summary>
        Protected Sub LoadConnections(ByVal selectedConnectionManager As String)

            ' Load default values of dropdown box
            ClearFileConnectionDropDownItemsAndAddDefaultItems(COMMAND_SELECT)

            ' Set select connection manager command to be at the top
            cboFileConnectionManager.Items.Add(COMMAND_NEW_CONNECTION_MANAGER)

            Dim connEnum As ConnectionEnumerator = _connections.GetEnumerator()

            ' Enumerate the connections and find the file connections
            While connEnum.MoveNext

                Dim conn As ConnectionManager = connEnum.Current

                If Not (conn.CreationName Is Nothing) Then
                    ' Contains is a substring test, so both FILE and FLATFILE connection managers
                    ' are listed.
                    If conn.CreationName.Contains("FILE") Then
                        cboFileConnectionManager.Items.Add(conn.Name)
                        _connectionService.AddConnectionToPackage(conn)
                    End If
                End If
            End While

            ' Set default index
            If selectedConnectionManager.Length > 0 Then
                ' Both branches change the selection and so raise
                ' cboFileConnectionManager_SelectedIndexChanged; index 0 is '<Select>', which that
                ' handler treats as an ordinary item.
                cboFileConnectionManager.SelectedItem = selectedConnectionManager
            Else
                cboFileConnectionManager.SelectedIndex = 0
            End If

        End Sub

        ''' <summary>
        ''' Switches the second combo between a variable list and a connection list according to the
        ''' source type text.
        ''' </summary>
        Private Sub cboSourcePathVariable_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboSourcePathVariable.SelectedIndexChanged

            ' Check if 'Variable' or 'Connection Manager' was selected. If it was, 
            '   setup the drop down for displaying the correct list.
            Try
                If cboSourcePathVariable.Text = "Connection Manager" Then
                    ' The connection list is loaded only on the first event while 'Connection
                    ' Manager' stays chosen; later events for the same choice keep the current
                    ' list and selection.
                    If count < 1 Then
                        SetErrorLabelText("*You must select a connection manager.")
                        count = count + 1
                        lblVariable.Text = "Select connection manager:"
                        LoadConnections()
                    End If
                Else
                    ' Any text other than 'Connection Manager' is treated as 'Variable': the list
                    ' is rebuilt every time and count is reset, so a later switch back reloads the
                    ' connections.
                    SetErrorLabelText("*You must select a variable.")
                    lblVariable.Text = "Select variable:"
                    count = 0
                    LoadTaskVariablesInDropDown()
                End If
            Catch ex As Exception
                MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
            End Try
            
        End Sub

        ''' <summary>
        ''' An empty message hides the label; any other text is shown.
        ''' </summary>
        Private Sub SetErrorLabelText(ByVal msg As String)
            If msg.Length = 0 Then
                lblError.Visible = False
            Else
                lblError.Text = msg
                lblError.Visible = True
            End If
        End Sub

        Private Sub LoadConnections()
            LoadConnections(String.Empty)
        End Sub

        Private Sub LoadTaskVariablesInDropDown()
            LoadTaskVariablesInDropDown(String.Empty)
        End Sub

        ''' <summary>
        ''' Clears the list and puts newDefault at index 0, so the command that callers add next
        ''' sits at index 1.
        ''' </summary>
        Private Sub ClearFileConnectionDropDownItemsAndAddDefaultItems(ByVal newDefault As String)
            cboFileConnectionManager.Items.Clear()
            ' Add default select line
            cboFileConnectionManager.Items.Add(newDefault)
            cboFileConnectionManager.Visible = True
        End Sub

        ''' <summary>
        ''' Lists only non-system String variables of the task host, because the path must be text,
        ''' after '&lt;Select&gt;' and the new variable command.
        ''' </summary>
        Private Sub LoadTaskVariablesInDropDown(ByVal selectedVariableName As String)

            ClearFileConnectionDropDownItemsAndAddDefaultItems(COMMAND_SELECT)

            ' Set select variable command to be at the top
            cboFileConnectionManager.Items.Add(COMMAND_NEW_VARIABLE)

            Dim loEnumVariables As Microsoft.SqlServer.Dts.Runtime.VariableEnumerator = CType(Me._taskHost, Microsoft.SqlServer.Dts.Runtime.DtsContainer).Variables.GetEnumerator()

            While loEnumVariables.MoveNext()
                Dim loVariable As Variable = loEnumVariables.Current

                If (loVariable.DataType = TypeCode.String) Then
                    If Not loVariable.SystemVariable Then
                        cboFileConnectionManager.Items.Add(loVariable.Name)
                    End If
                End If
            End While

            ' Set default index
            If selectedVariableName.Length > 0 Then
                ' Selecting the item raises the selection handler, which rebuilds the property
                ' grid.
                cboFileConnectionManager.SelectedItem = selectedVariableName
            Else
                cboFileConnectionManager.SelectedIndex = 0
            End If

        End Sub

        ''' <summary>
        ''' Determines whether a variable or connection manager is selected by the user.
        ''' </summary>
        Private Sub cboFileConnectionManager_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try

                ' If the user clicked the create new connection cboFileConnectionManager, then enable the new
                '   connection cboFileConnectionManager
                Dim sourceComboBox As ComboBox = CType(sender, ComboBox)

                ' Each selection is sorted by its text into one of three cases: the new connection
                ' command, the new variable command, or anything else, which is taken as the
                ' chosen source.
                If sourceComboBox.SelectedItem IsNot Nothing Then
                    If sourceComboBox.SelectedItem.ToString = COMMAND_NEW_CONNECTION_MANAGER Then

                        ' Reloading the list below raises this handler again with the new
                        ' selection; countFile keeps that nested event from opening another
                        ' dialog.
                        If countFile < 1 Then
                            countFile = countFile + 1

                            ' Bring up the dialog for creating the new connection and add it to the parent package if created.
                            Dim connectionManagerService As IDtsConnectionService = TryCast(_serviceProvider.GetService(GetType(IDtsConnectionService)), IDtsConnectionService)

                            If connectionManagerService IsNot Nothing Then
                                ' CreateConnection opens the new connection dialog for the FILE
                                ' type and returns the connections created, which is empty when
                                ' the user cancels.
                                Dim newConnections As ArrayList = connectionManagerService.CreateConnection("FILE")

                                If newConnections.Count > 0 Then
                                    Dim conn As ConnectionManager = TryCast(newConnections(0), ConnectionManager)

                                    If conn IsNot Nothing Then
                                        ' Only the first created connection is selected; a result
                                        ' that isn't a ConnectionManager reloads the list with
                                        ' '<Select>' selected.
                                        LoadConnections(conn.Name)
                                    Else
                                        LoadConnections(String.Empty)
                                    End If
                                Else
                                    ' Nothing was created, so the selection returns to '<Select>',
                                    ' which re-enters this handler as an ordinary item and resets
                                    ' countFile.
                                    cboFileConnectionManager.SelectedIndex = 0
                                End If
                            End If
                        End If

                    ElseIf sourceComboBox.SelectedItem.ToString = COMMAND_NEW_VARIABLE Then

                        ' Used to pop-up the dialog
                        _dtsVariableService = TryCast(_serviceProvider.GetService(GetType(IDtsVariableService)), IDtsVariableService)
                        ' Nothing is returned when the dialog is cancelled.
                        Dim newVariable As Variable = _dtsVariableService.PromptAndCreateVariable(parentWindow, variableContainer)

                        If newVariable IsNot Nothing Then
                            ' Reloads the String variable list and selects the new name; a new
                            ' variable of another type is not listed, since only String variables
                            ' are added.
                            Me.LoadTaskVariablesInDropDown(newVariable.Name)
                        Else
                            cboFileConnectionManager.SelectedIndex = 0
                        End If
                    Else
                        ' A real source, or '<Select>', clears the error text and rebuilds the
                        ' property grid from the saved task values.
                        SetErrorLabelText(String.Empty)
                        SetRuntimeConnection(sourceComboBox.SelectedItem.ToString)
                        countFile = 0
                    End If
                End If
            Catch ex As Exception
                MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
            End Try

        End Sub

        ''' <summary>
        ''' Rebuilds the property grid through LoadTaskValues; exceptions propagate to the selection
        ''' handler, which shows them.
        ''' </summary>
        Private Sub SetRuntimeConnection(ByVal repositoryConnectionManagerID As String)
            Try
                LoadTaskValues()
            Catch e As Exception
                Throw
            End Try
        End Sub

        ''' <summary>
        ''' Saves all form values back to the package.
        ''' </summary>
        Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOKNew.Click

            Try
                ' Nothing is saved and the dialog stays open unless validation passes and the file
                ' check returns True; DialogResult OK then closes it.
                If ValidateFormValues() Then
                    Dim fileName As String = GetSelectedFile()

                    If CheckForExistingFileAndVerifyWithUser(fileName) Then
                        SaveTaskValues()
                        Me.DialogResult = System.Windows.Forms.DialogResult.OK
                    End If
                End If
            Catch ex As Exception
                MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
            End Try

        End Sub

        ''' <summary>
        ''' Collects every problem into one message separated by line feeds, so with nothing chosen
        ''' in either combo the user sees both lines at once.
        ''' </summary>
        Private Function ValidateFormValues() As Boolean
            Dim errMsg As String = String.Empty

            If cboSourcePathVariable.SelectedItem Is Nothing OrElse cboSourcePathVariable.SelectedItem.ToString.Length = 0 Then
                errMsg = "You must select a source path." + Chr(10)
            End If
            ' '<Select>' counts as no selection, so the placeholder alone never passes.
            If cboFileConnectionManager.SelectedItem Is Nothing OrElse cboFileConnectionManager.SelectedItem.ToString.Length = 0 OrElse cboFileConnectionManager.SelectedItem.ToString = COMMAND_SELECT Then
                errMsg = errMsg + "You must select a variable / connection manager." + Chr(10)
            End If

            If errMsg.Length > 0 Then
                ' Shown as information, then False is returned so btnOK_Click saves nothing.
                MessageHandler.ShowMessage(errMsg, "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
                Return False
            End If

            Return True

        End Function

        ''' <summary>
        ''' This us used for persisting the task object to the hosting application. Any values that need saved in the 
        ''' package need to be set here.
        ''' </summary>
        Private Sub SaveTaskValues()

            ' Save check status of stop package execution checkbox.
            SharedMethods.SetValue(_taskHost, "StopExecutionOnError", chkStopPackageExecution.Checked)

            ' Save the drop down list selection for "Variable" or "Connection Manager".
            SharedMethods.SetValue(_taskHost, "SelectedSourceType", cboSourcePathVariable.SelectedItem.ToString)

            ' Save the drop down list selection for variable name or connection manager name.
            SharedMethods.SetValue(_taskHost, "SelectedVariableOrConnectionManager", cboFileConnectionManager.SelectedItem.ToString)

            ' Each grid value is filtered so placeholder text is stored as an empty string. These
            ' keys must match those read in SetSelectedVariablesOnPropertiesGrid, including
            ' File_Content, File_Size and File_Exists, whose names differ from the grid
            ' properties.
            Dim deptTask As Properties_Task = TryCast(FilePropertiesGrid.SelectedObject, Properties_Task)
            If deptTask IsNot Nothing Then
                SharedMethods.SetValue(_taskHost, "File_CreationTime", FilterOutDefaultPropertyGridDropDownMessage(deptTask.CreationTime))
                SharedMethods.SetValue(_taskHost, "File_CreationTimeUtc", FilterOutDefaultPropertyGridDropDownMessage(deptTask.CreationTimeUtc))
                SharedMethods.SetValue(_taskHost, "File_Extension", FilterOutDefaultPropertyGridDropDownMessage(deptTask.Extension))
                SharedMethods.SetValue(_taskHost, "File_FileInUse", FilterOutDefaultPropertyGridDropDownMessage(deptTask.FileInUse))
                SharedMethods.SetValue(_taskHost, "File_FileName", FilterOutDefaultPropertyGridDropDownMessage(deptTask.FileName))
                SharedMethods.SetValue(_taskHost, "File_Hidden", FilterOutDefaultPropertyGridDropDownMessage(deptTask.Hidden))
                SharedMethods.SetValue(_taskHost, "File_LastAccessTime", FilterOutDefaultPropertyGridDropDownMessage(deptTask.LastAccessTime))
                SharedMethods.SetValue(_taskHost, "File_LastAccessTimeUtc", FilterOutDefaultPropertyGridDropDownMessage(deptTask.LastAccessTimeUtc))
                SharedMethods.SetValue(_taskHost, "File_LastWriteTime", FilterOutDefaultPropertyGridDropDownMessage(deptTask.LastWriteTime))
                SharedMethods.SetValue(_taskHost, "File_LastWriteTimeUtc", FilterOutDefaultPropertyGridDropDownMessage(deptTask.LastWriteTimeUtc))
                SharedMethods.SetValue(_taskHost, "File_Readonly", FilterOutDefaultPropertyGridDropDownMessage(deptTask.Readonly))
                SharedMethods.SetValue(_taskHost, "File_Compressed", FilterOutDefaultPropertyGridDropDownMessage(deptTask.Compressed))
                SharedMethods.SetValue(_taskHost, "File_Archived", FilterOutDefaultPropertyGridDropDownMessage(deptTask.Archived))
                SharedMethods.SetValue(_taskHost, "File_Encrypted", FilterOutDefaultPropertyGridDropDownMessage(deptTask.Encrypted))
                SharedMethods.SetValue(_taskHost, "File_Content", FilterOutDefaultPropertyGridDropDownMessage(deptTask.FileContent))
                SharedMethods.SetValue(_taskHost, "File_Size", FilterOutDefaultPropertyGridDropDownMessage(deptTask.FileSize))
                SharedMethods.SetValue(_taskHost, "File_Exists", FilterOutDefaultPropertyGridDropDownMessage(deptTask.FileExists))
            End If

        End Sub

        ''' <summary>
        ''' Formatting the placeholder with [a-zA-Z0-9]+ gives the pattern 'No [a-zA-Z0-9]+
        ''' variables exist'; for example 'No DateTime variables exist' matches and becomes an empty
        ''' string, while a variable name passes through unchanged. The match is not anchored, so
        ''' any value containing such text is cleared.
        ''' </summary>
        Private Shared Function FilterOutDefaultPropertyGridDropDownMessage(ByVal value As String) As String
            Dim defaultValue As Regex = New Regex(String.Format(DEFAULT_PROPERTIES_GRID_DROP_DOWN_VALUE, "[a-zA-Z0-9]+"))

            If defaultValue.Match(value).Success Then
                Return String.Empty
            End If

            Return value
        End Function

        Private Function CheckForExistingFileAndVerifyWithUser(ByVal fileName As String) As Boolean

            Return True

        End Function

        ''' <summary>
        ''' Resolves the file path from the chosen source type: a connection manager's connection
        ''' string for 'Connection Manager', otherwise the chosen variable's current value.
        ''' </summary>
        Private Function GetSelectedFile() As String
            Dim fileName As String

            If cboSourcePathVariable.SelectedItem.ToString = "Connection Manager" Then
                ' Getting the file from the connection service.
                fileName = GetSelectedFileFromConnectionService()
            Else
                ' Getting the file from a variable.
                fileName = GetSelectedFileFromVariable()
            End If

            Return fileName
        End Function

        Private Function GetSelectedFileFromVariable() As String

            Dim fileName As String
            Dim variableName As String = cboFileConnectionManager.SelectedItem.ToString

            ' A name not found among the task host's variables yields an empty string instead of
            ' failing on the indexer.
            If _taskHost.Variables.Contains(variableName) Then
                fileName = _taskHost.Variables(variableName).Value.ToString
            Else
                fileName = String.Empty
            End If

            Return fileName

        End Function

        Private Function GetSelectedFileFromConnectionService() As String
            Dim fileName As String
            Dim connectionManagerName As String = cboFileConnectionManager.SelectedItem.ToString

            ' A name not found among the package connections yields an empty string.
            If _connections.Contains(connectionManagerName) Then
                fileName = _connections(connectionManagerName).ConnectionString
            Else
                fileName = String.Empty
            End If

            Return fileName
        End Function

#End Region

#Region " Properties Grid, SOL AST"

        ''' <summary>
        ''' Loads the package values and binds the tasks properties to the property values 
        ''' that were saved in the package on the last execution.
        ''' </summary>
        Private Sub LoadTaskValues()

            taskHostValue = _taskHost
            Dim myProperty As String
            myProperty = taskHostValue.Properties("File_FileName").GetValue(_taskHost).ToString

            ' A fresh grid object is built on each call, so unsaved grid edits are replaced by the
            ' saved task values whenever the source selection changes. The drop-down lists are
            ' refreshed before the object is placed in the grid and the saved values are applied
            ' after, so the grid shows current variables and saved choices.
            Dim deptTask As Properties_Task = New Properties_Task

            ' Populate all the drop downs on the property grid
            BindPropertyGridDropDownsToVariables()

            ' Set the property grid object
            FilePropertiesGrid.SelectedObject = deptTask

            ' Set the specific values on the property grid
            SetSelectedVariablesOnPropertiesGrid()

            ' The cboFileConnectionManager should only be visible if a variable or connection is selected.
            cboFileConnectionManager.Visible = True

        End Sub

        ''' <summary>
        ''' Builds the choices for one grid drop-down: an empty entry, the new variable command,
        ''' then the user variable names of the given type. VB array bounds are inclusive, so
        ''' values(Count + 1) holds Count + 2 entries; for example, three DateTime variables give
        ''' five elements: '', the command and the three names.
        ''' </summary>
        Private Function PopulateVariables(ByVal type As TypeCode) As String()
            Dim userVariables As List(Of Variable) = Me.GetUserVariables(type)

            ' Add 2 to the length of the returned variable array.  One is to account for the ability to create a new
            ' variable and the other is to account for a scenario where you can leave it blank.
            Dim values(userVariables.Count + 1) As String

            ' Add blank as a selection and the ability to create a new variable
            values(0) = String.Empty
            values(1) = COMMAND_NEW_VARIABLE

            Dim i As Integer = 2
            For Each var As Variable In userVariables
                values(i) = var.Name
                i = i + 1
            Next

            Return values
        End Function

        ''' <summary>
        ''' Walks the task host's variables and keeps the non-system ones whose DataType equals the
        ''' requested TypeCode, in enumerator order.
        ''' </summary>
        Private Function GetUserVariables(ByVal type As TypeCode) As List(Of Variable)
            Dim userVariables As List(Of Variable) = New List(Of Variable)

            Dim loVariableEnumu As VariableEnumerator = DirectCast(_taskHost, DtsContainer).Variables.GetEnumerator

            While loVariableEnumu.MoveNext

                ' The below code populates all the drop downs on the package that 
                ' the user can enter. Those values will be used in the textbox.

                Dim loVariable As Variable = loVariableEnumu.Current

                ' Load only user variables of the requested type
                If (loVariable.DataType = type) AndAlso Not loVariable.SystemVariable Then
                    userVariables.Add(loVariable)
                End If

            End While

            Return userVariables
        End Function

        ''' <summary>
        ''' Fills the shared drop-down list of each property editor type with variables of the type
        ''' that property accepts; these TypeCodes should agree with GetPropertyTypeCode so a
        ''' variable created from a drop-down appears in that same list.
        ''' </summary>
        Private Sub BindPropertyGridDropDownsToVariables()
            Properties_FileName._ListofFileName = PopulateVariables(TypeCode.String)
            Properties_Extension._ListofExtension = PopulateVariables(TypeCode.String)
            Properties_CreationTime._ListofCreationTime = PopulateVariables(TypeCode.DateTime)
            Properties_CreationTimeUtc._ListofCreationTimeUtc = PopulateVariables(TypeCode.DateTime)
            Properties_LastAccessTime._ListofLastAccessTime = PopulateVariables(TypeCode.DateTime)
            Properties_LastAccessTimeUtc._ListofLastAccessTimeUtc = PopulateVariables(TypeCode.DateTime)
            Properties_LastWriteTime._ListofLastWriteTime = PopulateVariables(TypeCode.DateTime)
            Properties_LastWriteTimeUtc._ListofLastWriteTimeUtc = PopulateVariables(TypeCode.DateTime)
            Properties_FileInUse._ListofFileInUse = PopulateVariables(TypeCode.Boolean)
            Properties_Hidden._ListofHidden = PopulateVariables(TypeCode.Boolean)
            Properties_Readonly._ListofReadonly = PopulateVariables(TypeCode.Boolean)
            Properties_Compressed._ListofCompressed = PopulateVariables(TypeCode.Boolean)
            Properties_Archived._ListofArchived = PopulateVariables(TypeCode.Boolean)
            Properties_Encrypted._ListofEncrypted = PopulateVariables(TypeCode.Boolean)
            Properties_FileContent._ListofFileContent = PopulateVariables(TypeCode.String)
            Properties_FileSize._ListofFileSize = PopulateVariables(TypeCode.Int64)
            Properties_FileExists._ListofFileExists = PopulateVariables(TypeCode.Boolean)
        End Sub

        ''' <summary>
        ''' Sets one grid property by its label text, so the case labels must equal the grid labels;
        ''' an unknown label only shows a message.
        ''' </summary>
        Private Sub SetSinglePropertyGridVariablesAndValue(ByVal [property] As String, ByVal value As String)

            Dim deptTask As Properties_Task = TryCast(FilePropertiesGrid.SelectedObject, Properties_Task)
            If deptTask IsNot Nothing Then

                Select Case [property]
                    Case "CreationTime"
                        deptTask.CreationTime = value
                    Case "CreationTimeUtc"
                        deptTask.CreationTimeUtc = value
                    Case "Extension"
                        deptTask.Extension = value
                    Case "FileInUse"
                        deptTask.FileInUse = value
                    Case "FileName"
                        deptTask.FileName = value
                    Case "Hidden"
                        deptTask.Hidden = value
                    Case "LastAccessTime"
                        deptTask.LastAccessTime = value
                    Case "LastAccessTimeUtc"
                        deptTask.LastAccessTimeUtc = value
                    Case "LastWriteTime"
                        deptTask.LastWriteTime = value
                    Case "LastWriteTimeUtc"
                        deptTask.LastWriteTimeUtc = value
                    Case "Readonly"
                        deptTask.Readonly = value
                    Case "Compressed"
                        deptTask.Compressed = value
                    Case "Archived"
                        deptTask.Archived = value
                    Case "Encrypted"
                        deptTask.Encrypted = value
                    Case "FileContent"
                        deptTask.FileContent = value
                    Case "FileSize"
                        deptTask.FileSize = value
                    Case "FileExists"
                        deptTask.FileExists = value
                    Case Else
                        MessageHandler.ShowMessage(String.Format("Error occurred. Property {0} does not exist.", [property]), "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
                End Select

            End If
        End Sub

        ''' <summary>
        ''' Copies each saved File_* task property into the grid object as text; the keys mirror
        ''' those written by SaveTaskValues.
        ''' </summary>
        Private Sub SetSelectedVariablesOnPropertiesGrid()

            Dim deptTask As Properties_Task = TryCast(FilePropertiesGrid.SelectedObject, Properties_Task)
            If deptTask IsNot Nothing Then

                deptTask.CreationTime = SharedMethods.GetStringProperty(_taskHost, "File_CreationTime")
                deptTask.CreationTimeUtc = SharedMethods.GetStringProperty(_taskHost, "File_CreationTimeUtc")
                deptTask.Extension = SharedMethods.GetStringProperty(_taskHost, "File_Extension")
                deptTask.FileInUse = SharedMethods.GetStringProperty(_taskHost, "File_FileInUse")
                deptTask.FileName = SharedMethods.GetStringProperty(_taskHost, "File_FileName")
                deptTask.Hidden = SharedMethods.GetStringProperty(_taskHost, "File_Hidden")
                deptTask.LastAccessTime = SharedMethods.GetStringProperty(_taskHost, "File_LastAccessTime")
                deptTask.LastAccessTimeUtc = SharedMethods.GetStringProperty(_taskHost, "File_LastAccessTimeUtc")
                deptTask.LastWriteTime = SharedMethods.GetStringProperty(_taskHost, "File_LastWriteTime")
                deptTask.LastWriteTimeUtc = SharedMethods.GetStringProperty(_taskHost, "File_LastWriteTimeUtc")
                deptTask.Readonly = SharedMethods.GetStringProperty(_taskHost, "File_Readonly")
                deptTask.Compressed = SharedMethods.GetStringProperty(_taskHost, "File_Compressed")
                deptTask.Archived = SharedMethods.GetStringProperty(_taskHost, "File_Archived")
                deptTask.Encrypted = SharedMethods.GetStringProperty(_taskHost, "File_Encrypted")
                deptTask.FileContent = SharedMethods.GetStringProperty(_taskHost, "File_Content")
                deptTask.FileSize = SharedMethods.GetStringProperty(_taskHost, "File_Size")
                deptTask.FileExists = SharedMethods.GetStringProperty(_taskHost, "File_Exists")

            End If
        End Sub

        ''' <summary>
        ''' This event cancels any saving and closes the package
        ''' </summary>
        Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancelNew.Click
            ' Only sets the result; no task value is written.
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        End Sub

        ''' <summary>
        ''' This event handles a property grid change and lets the user create a new variable
        ''' for the selected file property.
        ''' </summary>
        Private Sub FilePropertiesGrid_PropertyValueChanged(ByVal s As Object, ByVal e As System.Windows.Forms.PropertyValueChangedEventArgs) Handles FilePropertiesGrid.PropertyValueChanged

            Try
                ' Acts only when the chosen value is the new variable command; other grid edits
                ' are left as the user made them.
                If e.ChangedItem.Value.ToString() = COMMAND_NEW_VARIABLE Then
                    ' The selected grid item's label names the property; for example 'FileSize'
                    ' maps to Int64, which is passed as the type offered in the new variable
                    ' dialog.
                    Dim selectedTypeCode As TypeCode = GetPropertyTypeCode(FilePropertiesGrid.SelectedGridItem.Label)
                    Dim newVariable As Variable = Me._dtsVariableService.PromptAndCreateVariable(parentWindow, variableContainer, "Variable", "User", Me.ConvertTypeCodeToType(selectedTypeCode))

                    If newVariable IsNot Nothing Then
                        ' Lists are rebuilt first so the new variable appears in the drop-downs
                        ' before it is assigned.
                        Me.BindPropertyGridDropDownsToVariables()

                        ' The dialog can produce a different type, so the result is checked
                        ' against the property's TypeCode; a mismatch shows a message and clears
                        ' the property instead of keeping the command text.
                        If selectedTypeCode = newVariable.DataType Then
                            Me.SetSinglePropertyGridVariablesAndValue(FilePropertiesGrid.SelectedGridItem.Label, newVariable.Name)
                        Else
                            MessageHandler.ShowMessage(String.Format("The DataType for variable '{1}' is '{0}'. This selection is invalid. The datatype for '{3}' must be a '{2}'.", newVariable.DataType.ToString(), newVariable.Name, selectedTypeCode.ToString(), FilePropertiesGrid.SelectedGridItem.Label), "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
                            Me.SetSinglePropertyGridVariablesAndValue(FilePropertiesGrid.SelectedGridItem.Label, String.Empty)
                        End If
                    Else
                        ' The dialog was cancelled, so the property is cleared and the command
                        ' text is not left as its value.
                        Me.SetSinglePropertyGridVariablesAndValue(FilePropertiesGrid.SelectedGridItem.Label, String.Empty)
                    End If
                End If
            Catch ex As Exception
                MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
            End Try
        End Sub

        ''' <summary>
        ''' Maps a grid label to the TypeCode its variable must have; an unknown label, or no
        ''' Properties_Task in the grid, yields TypeCode.Object after any message.
        ''' </summary>
        Private Function GetPropertyTypeCode(ByVal [property] As String) As TypeCode

            Dim deptTask As Properties_Task = TryCast(FilePropertiesGrid.SelectedObject, Properties_Task)
            If deptTask IsNot Nothing Then

                Select Case [property]
                    Case "CreationTime"
                        Return TypeCode.DateTime
                    Case "CreationTimeUtc"
                        Return TypeCode.DateTime
                    Case "Extension"
                        Return TypeCode.String
                    Case "FileInUse"
                        Return TypeCode.Boolean
                    Case "FileName"
                        Return TypeCode.String
                    Case "Hidden"
                        Return TypeCode.Boolean
                    Case "LastAccessTime"
                        Return TypeCode.DateTime
                    Case "LastAccessTimeUtc"
                        Return TypeCode.DateTime
                    Case "LastWriteTime"
                        Return TypeCode.DateTime
                    Case "LastWriteTimeUtc"
                        Return TypeCode.DateTime
                    Case "Readonly"
                        Return TypeCode.Boolean
                    Case "Compressed"
                        Return TypeCode.Boolean
                    Case "Archived"
                        Return TypeCode.Boolean
                    Case "Encrypted"
                        Return TypeCode.Boolean
                    Case "FileContent"
                        Return TypeCode.String
                    Case "FileSize"
                        Return TypeCode.Int64
                    Case "FileExists"
                        Return TypeCode.Boolean
                    Case Else
                        MessageHandler.ShowMessage(String.Format("Error occurred. Property {0} does not exist.", [property]), "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
                End Select

            End If

            Return TypeCode.Object
        End Function

        ''' <summary>
        ''' Opens the about box modally and returns to this dialog when it closes.
        ''' </summary>
        Private Sub button3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAboutNew.Click
            Dim f As New AboutForm()
            f.ShowDialog()
        End Sub

        ''' <summary>
        ''' Opens the expressions window from BaseForm for the task host; failures are shown without
        ''' an owner window.
        ''' </summary>
        Private Sub ExpressionsButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ExpressionsButton.Click
            Try
                Me.ShowExpressionsWindow(Me._taskHost)
            Catch ex As Exception
                MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
            End Try

        End Sub

#End Region

    End Class
    
End Namespace
