' Edits the settings of a task that runs a child SSIS package: where that package is stored (file
' or SQL Server), its password, the connection manager, the catalog environment and execution
' mode, and the variable and connection mappings between this package and the child. The
' constructor reads the saved values from the TaskHost properties, and OkButton_Click validates
' them and writes them back. LoadTargetPackage loads the child package on demand and fills the
' target variable and connection lists. Because targetPackage stays Nothing until that load,
' several click and change handlers trigger it first. All mappings live in one shared list, and
' each grid shows a copy filtered by MappingType, so every add or delete edits the shared list and
' then rebinds the grid.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.IO
Imports System.Windows.Forms
Imports DevExpress.XtraEditors
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Runtime.Design
Imports System.Text.RegularExpressions
Imports Microsoft.SqlServer.Dts.Design

Namespace AdvancedExecutePackageTask.UI
Partial Public Class AdvancedExecutePackageForm
    Inherits BaseForm

    ''' <summary>
    ''' Designer-only constructor: it builds the controls but leaves the task host, connections and
    ''' service provider as Nothing, so the handlers that use them are not usable from an instance
    ''' made this way.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

#Region "---Members---"
    ''' <summary>
    ''' The task being edited. Its named properties are read in the constructor and written in
    ''' OkButton_Click.
    ''' </summary>
    Dim _taskHost As TaskHost
    ''' <summary>
    ''' Connection managers of the package that contains this task. They fill the source connection
    ''' list and back the server connection manager choice.
    ''' </summary>
    Dim mConnections As Connections
    ''' <summary>
    ''' The child package. It stays Nothing until LoadTargetPackage succeeds, and the target
    ''' variable and connection lists are built from it.
    ''' </summary>
    Dim targetPackage As Package
    Private mMappings As IList(Of MappingCollection.mappingRecord)
    ''' <summary>
    ''' Lazily creates an empty list, so readers never get Nothing, even after the setter stores
    ''' Nothing from an empty saved property.
    ''' </summary>
    Private Property Mappings As IList(Of MappingCollection.mappingRecord)
        Get
            If (mMappings Is Nothing) Then
                mMappings = New List(Of MappingCollection.mappingRecord)
            End If
            Return mMappings
        End Get
        Set(ByVal value As IList(Of MappingCollection.mappingRecord))
            mMappings = value
        End Set
    End Property

    ''' <summary>
    ''' Path of the package whose mappings are currently shown. PackagePathTextbox_Leave compares
    ''' against it, so leaving the box without editing the path neither reloads the package nor
    ''' wipes the mappings.
    ''' </summary>
    Private mCurrentPath As String = String.Empty
    Private mServiceProvider As IServiceProvider

    ''' <summary>
    ''' Placeholder text in the environment list. ValidateForm treats it as "no environment chosen",
    ''' and OkButton_Click saves an empty string in its place.
    ''' </summary>
    Const SelectEnvironment As String = "[Select Environment]"
#End Region
#Region "---Form Load---"
    ''' <summary>
    ''' Restores the saved task settings into the controls. The enum lists are filled before any
    ''' EditValue is assigned, so the saved values have items to match.
    ''' </summary>
    Public Sub New(ByVal taskHost As TaskHost, ByVal connections As Connections, ByVal serviceProvider As System.IServiceProvider)
        ' Skin setup is cosmetic, so any failure is ignored and the form still opens.
        Try
            DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Black"
            DevExpress.Skins.SkinManager.EnableFormSkins()
            DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()
        Catch ex As Exception

        End Try
        ' This call is required by the designer.
        InitializeComponent()
        SetAutoCompleteMode(PackagePathTextbox, AutoCompleteSource.FileSystem, AutoCompleteMode.Suggest)
        ShowLoading(String.Empty, "")
        ' Lets the loading indicator paint before the property reads and list filling below, which
        ' may be slow.
        System.Windows.Forms.Application.DoEvents()
        Try

            Me._taskHost = taskHost
            Me.mConnections = connections
            mServiceProvider = serviceProvider

            If (Not Me._taskHost Is Nothing) Then
                LoadComboBoxWithEnum(PackageLocationComboBox, GetType(Enums.SSISStorageLocation), "Select Storage Location")
                LoadComboBoxWithEnum(Me.MappingDirectionLookupEdit, GetType(Enums.AdvancedPackageMappingDirection), "Select Mapping Direction Location")
                LoadComboBoxWithEnum(CatalogExecutionModeLookupEdit, GetType(Enums.SsisCatalogExecutionMode), "Select Execution Mode")
                ' Default for a new task. It is overwritten further down only when a package path
                ' was saved.
                Me.PackageLocationComboBox.EditValue = Enums.SSISStorageLocation.File
                ' Read outside the saved-path check, so the checkbox reflects the property even
                ' for a task with no package yet.
                Me.RunIn32BitCheckbox.Checked = Convert.ToBoolean(Me._taskHost.Properties("RunIn32BitMode").GetValue(_taskHost))

                If (Not Me._taskHost.Properties("ConnectionManager").GetValue(_taskHost) Is Nothing AndAlso Me._taskHost.Properties("ConnectionManager").GetValue(_taskHost).ToString() <> String.Empty) Then
                    ' Passes the saved connection manager value so the helper can preselect it.
                    ' Otherwise an empty string means nothing is preselected.
                    LoadDBConnectionManagersIntoCombobox(ConnectionManagerCombobox, connections, Me._taskHost.Properties("ConnectionManager").GetValue(_taskHost).ToString())
                Else
                    LoadDBConnectionManagersIntoCombobox(ConnectionManagerCombobox, connections, String.Empty)
                End If

                If (Not Me._taskHost.Properties("PackagePath").GetValue(_taskHost) Is Nothing AndAlso Me._taskHost.Properties("PackagePath").GetValue(_taskHost).ToString() <> String.Empty) Then
                    ' Location, path and password are restored only together with a non-empty
                    ' saved path. A task without a path keeps File as its location.
                    Me.PackageLocationComboBox.EditValue = CType(Me._taskHost.Properties("PackageLocation").GetValue(_taskHost), Enums.SSISStorageLocation)
                    Me.PackagePathTextbox.Text = Me._taskHost.Properties("PackagePath").GetValue(_taskHost).ToString()
                    Me.PasswordTextbox.Text = Me._taskHost.Properties("PackagePassword").GetValue(_taskHost).ToString()
                    Dim catEnv As Object
                    catEnv = Me._taskHost.Properties("CatalogEnvironment").GetValue(_taskHost)
                    If catEnv IsNot Nothing Then
                        Dim env As String = catEnv.ToString()
                        If Not String.IsNullOrEmpty(env) Then
                            ' The saved environment becomes the only item and is selected, so
                            ' CatalogEnvironmentCombobox.Text matches the stored value and
                            ' OkButton_Click writes it back unchanged.
                            CatalogEnvironmentCombobox.Properties.Items.Add(env)
                            CatalogEnvironmentCombobox.SelectedIndex = 0
                        End If
                    End If

                    ' Marks the restored path as already loaded, so the first Leave event does not
                    ' reload the package and clear the restored mappings.
                    mCurrentPath = Me.PackagePathTextbox.Text
                    Me.Mappings = CType(Me._taskHost.Properties("Mappings").GetValue(_taskHost), List(Of MappingCollection.mappingRecord))
                    Me.LoadMappings()
                End If

                HideLoading()
            End If
        Catch ex As Exception
            HideLoading()
            MessageHandler.ShowMessage("Could not load form. Error was " & ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Replaces the list instead of clearing it. The grids keep showing their old filtered copies
    ''' until LoadMappings rebinds them.
    ''' </summary>
    Private Sub ClearMappings()
        Me.Mappings = New List(Of MappingCollection.mappingRecord)
    End Sub
    ''' <summary>
    ''' Rebinds both grids from the shared list. Variable mappings go to GridControl1 and connection
    ''' mappings go to GridControl2.
    ''' </summary>
    Private Sub LoadMappings()
        GridControl1.DataSource = GetMappingsForType(Mappings, "Variable")
        GridControl2.DataSource = GetMappingsForType(Mappings, "Connection")
    End Sub

    ''' <summary>
    ''' Fills the target variable list from the child package for the chosen direction. It also
    ''' clears the target selection and the source list, so the user must choose the pair again.
    ''' With no direction chosen, it does nothing.
    ''' </summary>
    Private Sub LoadVariables(ByVal taskHost As TaskHost)
        If MappingDirectionLookupEdit.EditValue Is Nothing Then Exit Sub

        Dim mapDirection As Enums.AdvancedPackageMappingDirection = CInt(MappingDirectionLookupEdit.EditValue)
        TargetPackageVariableCombobox.Properties.Items.Clear()
        TargetPackageVariableCombobox.EditValue = Nothing
        SourcePackageVariableCombobox.Properties.Items.Clear()

        If PackagePathTextbox.Text.CompareTo("") <> 0 Then
            ' Two passes over the same collection: the first lists non-System variables, and the
            ' second appends System ones, so user variables always appear first.
            For Each var As Variable In targetPackage.Variables
                If var.Namespace <> "System" Then
                    If mapDirection = Enums.AdvancedPackageMappingDirection.Outgoing Then
                        'Outgoing only requires access to variables for reading values.
                        'No readonly check is required
                        Me.TargetPackageVariableCombobox.Properties.Items.Add(var.Namespace & "::" & var.Name)
                    ElseIf mapDirection = Enums.AdvancedPackageMappingDirection.Incoming OrElse mapDirection = Enums.AdvancedPackageMappingDirection.OutgoingAndIncoming Then
                        'Readonly=false is required to write to the variables
                        If Not var.ReadOnly Then
                            Me.TargetPackageVariableCombobox.Properties.Items.Add(var.Namespace & "::" & var.Name)
                        End If
                    End If

                End If
            Next
            For Each var As Variable In targetPackage.Variables
                If var.Namespace = "System" Then
                    If mapDirection = Enums.AdvancedPackageMappingDirection.Outgoing Then
                        'Readonly variables can still be read from the parent package during run-time
                        'which is why the read-only check can be avoided.
                        Me.TargetPackageVariableCombobox.Properties.Items.Add(var.Namespace & "::" & var.Name)
                    ElseIf mapDirection = Enums.AdvancedPackageMappingDirection.Incoming OrElse mapDirection = Enums.AdvancedPackageMappingDirection.OutgoingAndIncoming Then
                        If Not var.ReadOnly Then
                            Me.TargetPackageVariableCombobox.Properties.Items.Add(var.Namespace & "::" & var.Name)
                        End If
                    End If
                End If
            Next
        End If
        ' Also triggers when the path box is empty, because then neither pass runs.
        If Me.TargetPackageVariableCombobox.Properties.Items.Count = 0 Then
            MessageHandler.ShowMessage("There are not any variables available in the target package for this mapping direction.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Adds a variable mapping only when both a target and a source are selected and a direction is
    ''' set. Any error is silently ignored.
    ''' </summary>
    Private Sub AddMappingButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddMappingButton.Click
        Try
            'Add Variable Mapping
            If (Me.TargetPackageVariableCombobox.SelectedIndex <> -1 AndAlso Me.SourcePackageVariableCombobox.SelectedIndex <> -1 AndAlso Not Me.MappingDirectionLookupEdit.EditValue Is Nothing) Then

                Mappings.Add(New MappingCollection.mappingRecord() With _
                             {.SourceObject = Me.SourcePackageVariableCombobox.Text, _
                              .TargetObject = Me.TargetPackageVariableCombobox.Text, _
                              .MappingDirection = CInt(Me.MappingDirectionLookupEdit.EditValue), _
                              .MappingType = "Variable"})
                ' Source stays disabled until a new target is chosen, because
                ' TargetPackageVariableCombobox_SelectedIndexChanged re-enables it.
                Me.SourcePackageVariableCombobox.Enabled = False
                Me.GridControl1.DataSource = Me.GetMappingsForType(Mappings, "Variable")
                GridView1.RefreshData()
                ' Rebuilds the target list and clears both selections, so the same pair cannot be
                ' added twice by a repeated click.
                LoadVariables(_taskHost)

            End If
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Adds a connection mapping when both lists have a selection. No MappingDirection is set on
    ''' these records, and errors are shown rather than ignored.
    ''' </summary>
    Private Sub AddConnectionButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddConnectionButton.Click
        Try
            If (Me.TargetConnectionCombobox.SelectedIndex <> -1 AndAlso Me.SourceConnectionCombobox.SelectedIndex <> -1) Then
                Dim mapping As New MappingCollection.mappingRecord

                mapping.TargetObject = Me.TargetConnectionCombobox.Text
                mapping.SourceObject = Me.SourceConnectionCombobox.Text
                mapping.MappingType = "Connection"

                Mappings.Add(mapping)
                LoadMappings()
                Me.SourceConnectionCombobox.Enabled = False

                Me.GridControl2.DataSource = Me.GetMappingsForType(Mappings, "Connection")
                GridView2.RefreshData()
                ' Refills both connection lists, which drops the current selections.
                LoadConnections()
            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns a new list holding only the records whose MappingType equals the given text exactly,
    ''' such as "Variable" or "Connection". It returns Nothing only when given Nothing, which the
    ''' Mappings getter never supplies.
    ''' </summary>
    Private Function GetMappingsForType(ByVal mappings As List(Of MappingCollection.mappingRecord), ByVal type As String) As List(Of MappingCollection.mappingRecord)
        If (mappings Is Nothing) Then Return Nothing
        Dim mappingsForType As New List(Of MappingCollection.mappingRecord)
        For Each mapping As MappingCollection.mappingRecord In mappings
            If mapping.MappingType = type Then mappingsForType.Add(mapping)
        Next

        Return mappingsForType
    End Function

    ''' <summary>
    ''' Sets the header text and the icon on load. A missing icon resource is reported but does not
    ''' stop the form from opening.
    ''' </summary>
    Private Sub ExecPackageTaskUIForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            TaskNameLabel.Text = "Advanced Execute Package Task"
            TaskDescriptionLabel.Text = "Configure the properties below to execute a child package"
            IconPictureBox.Image = CType(My.Resources.ResourceManager.GetObject("AdvancedExecutePackage50x50"), System.Drawing.Image)
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
        End Try
    End Sub

    ''' <summary>
    ''' Collects every problem as one line, and an empty result means the form is valid. For
    ''' example, an empty path with Server location and no connection manager chosen yields two
    ''' lines.
    ''' </summary>
    Private Function ValidateForm() As String
        Dim errorMessage As String = String.Empty

        If (Me.PackagePathTextbox.Text.Trim.Length = 0) Then errorMessage &= "Please choose a package to execute." & vbNewLine

        If (CInt(Me.PackageLocationComboBox.EditValue) = Enums.SSISStorageLocation.Server AndAlso Me.ConnectionManagerCombobox.Text = SelectConnectionManager) Then errorMessage &= "Please select a connection manager." & vbNewLine

        ' The environment message is appended once per mapping whose source is an $Environment::
        ' variable, so two such mappings with no environment produce the message twice.
        For Each m In Mappings
            If m.SourceObject.Contains("$Environment::") Then
                If (String.IsNullOrEmpty(CatalogEnvironmentCombobox.Text) OrElse CatalogEnvironmentCombobox.Text = SelectEnvironment) Then
                    errorMessage &= "An environment variable is configured in the mapping but an environment has not been chosen. Please choose an environment." & vbNewLine
                End If
            End If
        Next

        Return errorMessage
    End Function

    ''' <summary>
    ''' Loads the child package from a file or from SQL Server into targetPackage, then by default
    ''' refills the variable and connection lists. All errors end in a message box, and the loading
    ''' indicator is always hidden at the end.
    ''' </summary>
    Private Sub LoadTargetPackage(Optional ByVal loadConnectionsAndVariables As Boolean = True)
        Dim dtsApp As New Microsoft.SqlServer.Dts.Runtime.Application
        Dim pkgLocation As Enums.SSISStorageLocation = CInt(Me.PackageLocationComboBox.EditValue)
        Dim pkgPath As String = Me.PackagePathTextbox.Text.Trim
        Dim passwordEntered As Boolean = False

        ' Catalog controls are disabled on every load, so they stay unavailable whichever storage
        ' location is used.
        SetCatalogMode(False)

        Try
            While Not passwordEntered
                Try

                    ' A password is applied only when one is typed, so unprotected packages load
                    ' without one.
                    If (Me.PasswordTextbox.Text.Trim.Length > 0) Then
                        dtsApp.PackagePassword = PasswordTextbox.Text
                    End If
                    ShowLoading(String.Empty, "Loading Package...")
                    If (pkgLocation = Enums.SSISStorageLocation.File) Then
                        targetPackage = dtsApp.LoadPackage(pkgPath, Nothing)
                    Else
                        ' Returns before any load when no connection manager is chosen. The
                        ' Finally below still hides the loading indicator.
                        If (Me.ConnectionManagerCombobox.Text = SelectConnectionManager) Then
                            MessageHandler.ShowMessage("Choose a connection manager.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
                            Exit Sub
                        End If
                        Dim cm As ConnectionManager = Me.mConnections(Me.ConnectionManagerCombobox.Text)
                        Dim sqlServer As String
                        Dim pkgPathWithNoSqlServer As String
                        Dim additionalPathStart As Integer
                        ' The text before the first backslash is the server, and the rest is the
                        ' package path on it. For "SRV01\Finance\Load", the server is "SRV01"
                        ' (length 5), so the remaining path starts at 6 and is "Finance\Load". A
                        ' path with no backslash makes IndexOf return -1, Substring then throws,
                        ' and the outer Catch reports it.
                        sqlServer = pkgPath.Substring(0, pkgPath.IndexOf("\"))
                        additionalPathStart = sqlServer.Length + 1
                        pkgPathWithNoSqlServer = pkgPath.Substring(additionalPathStart)
                        ' The connection is released in Finally, so it is given back even when the
                        ' load throws.
                        Dim serverConnection As Object = cm.AcquireConnection(Nothing)
                        Try
                            targetPackage = dtsApp.LoadFromSqlServer2(pkgPathWithNoSqlServer, serverConnection, Nothing)
                        Finally
                            cm.ReleaseConnection(serverConnection)
                        End Try
                    End If
                    passwordEntered = True
                Catch ex As Exception
                    ' Only an exception whose message contains this code leads to a password
                    ' prompt. Any other error, or cancelling the prompt, is rethrown to the outer
                    ' Catch.
                    If (ex.Message.Contains("C0014037")) Then
                        HideLoading()
                        Dim passwordDialog As New PasswordForm
                        If (passwordDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
                            Me.PasswordTextbox.Text = passwordDialog.PasswordTextbox.Text
                            ' Retries with the new password, which has its own loop, prompt and
                            ' error handling. False skips the list refresh there because this
                            ' outer call does it below.
                            LoadTargetPackage(False)
                            passwordEntered = True
                        Else
                            Throw
                        End If
                    Else
                        Throw
                    End If
                End Try
            End While

            ' HideLoading runs before LoadConnections, and the Finally calls it again, so hiding
            ' it twice must be harmless.
            If (loadConnectionsAndVariables) Then
                LoadVariables(_taskHost)
                HideLoading()
                LoadConnections()
            End If
        Catch ex As Exception
            MessageHandler.ShowMessage("An error occurred while loading the package: " & ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
        Finally
            HideLoading()
        End Try

    End Sub

    ''' <summary>
    ''' The browse button opens a file dialog for the File location and a folder browser for Server.
    ''' A confirmed choice loads the package and resets the mappings for it.
    ''' </summary>
    Private Sub PackagePathTextbox_ButtonPressed(ByVal sender As System.Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles PackagePathTextbox.ButtonPressed
        If (CInt(Me.PackageLocationComboBox.EditValue) = Enums.SSISStorageLocation.File) Then
            Dim choosePackageDialog As New OpenFileDialog

            choosePackageDialog.DefaultExt = "dtsx"
            choosePackageDialog.Filter = "SSIS Packages (*.dtsx)|*.dtsx"
            choosePackageDialog.Multiselect = False

            Dim result As DialogResult
            result = choosePackageDialog.ShowDialog

            If result = DialogResult.OK Then
                PackagePathTextbox.Text = choosePackageDialog.FileName

                ' The filter only suggests .dtsx, so the extension is checked again because the
                ' dialog can still return another file.
                If Not (System.IO.Path.GetExtension(PackagePathTextbox.Text).ToUpper = ".DTSX") Then
                    MessageHandler.ShowMessage("You must choose a path to an SSIS package with an extension of DTSX.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
                    Exit Sub
                End If
                LoadTargetPackage(True)
                ' Mappings are cleared after the new package loads because they refer to the
                ' previous package's variables and connections.
                ClearMappings()
                LoadMappings()
                ' Records the loaded path so the Leave event does not load the same package again.
                mCurrentPath = PackagePathTextbox.Text
            End If
        Else
            If Me.ConnectionManagerCombobox.Text = SelectConnectionManager Then
                MessageHandler.ShowMessage("Choose a connection manager.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
                Exit Sub
            End If
            Try
                Dim folderList As New MSDBFolderList

                folderList.ConnectionInfo = New ConnectionInfo
                Dim connection As DbConnection = Nothing
                Dim connManager As ConnectionManager = Nothing
                Try

                    ' Points the browser at SQL Server storage using the chosen connection
                    ' manager's open connection and its data source and database. Any failure here
                    ' is reported as a connection problem and ends the handler.
                    folderList.ConnectionInfo.ConnectionLocationType = enumConnectionLocationType.SQLSERVER

                    connManager = Me.mConnections(Me.ConnectionManagerCombobox.Text)

                    connection = SharedMethods.GetConnectionFromConnectionManager(connManager)

                    folderList.ConnectionInfo.ConnectionManager = connManager.AcquireConnection(Nothing)
                    folderList.PackageLocation = enumConnectionLocationType.SQLSERVER
                    folderList.ConnectionInfo.SetConnectionInfo(connection.DataSource, String.Empty, String.Empty, False, connection.Database, "")
                Catch ex As Exception
                    MessageHandler.ShowMessage(String.Format("Could not connect to '{0}'. Verify the server is running", Me.ConnectionManagerCombobox.Text), "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
                    Exit Sub
                End Try
                folderList.ShowPackage = True
                Dim result As DialogResult
                result = folderList.ShowDialog

                If result = DialogResult.OK Then
                    PackagePathTextbox.Text = folderList.SelectedPath
                    LoadTargetPackage(True)
                    ClearMappings()
                    LoadMappings()
                End If

                ' Runs on cancel as well. The path text is then unchanged, so mCurrentPath still
                ' matches it.
                mCurrentPath = PackagePathTextbox.Text
            Catch ex As Exception
                MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
            Finally
                HideLoading()
            End Try
        End If

    End Sub

    Private Sub TargetPackageVariableCombobox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TargetPackageVariableCombobox.SelectedIndexChanged
        Try
            ' Takes the part after "::". For "User::Counter", IndexOf is 4, so the start is 6 and
            ' the length is 13 - 4 - 2 = 7, giving "Counter". Items are always built as
            ' Namespace::Name, so the separator is present whenever an item is selected.
            If Me.TargetPackageVariableCombobox.Text.IndexOf("::") < 0 Then Exit Sub
            ' Looks up the target variable by its name alone. Its data type is used only in the
            ' message when no source variable fits.
            Dim sourceObjectName As String = Me.TargetPackageVariableCombobox.Text.Substring(TargetPackageVariableCombobox.Text.IndexOf("::") + 2, TargetPackageVariableCombobox.Text.Length - TargetPackageVariableCombobox.Text.IndexOf("::") - 2)
            Dim sourceObjectDataType As System.TypeCode = targetPackage.Variables.Item(sourceObjectName).DataType
            Dim mapDirection As Enums.AdvancedPackageMappingDirection = CInt(Me.MappingDirectionLookupEdit.EditValue)

            Me.SourcePackageVariableCombobox.Properties.Items.Clear()
            Me.SourcePackageVariableCombobox.Enabled = True
            ' Source candidates come from the variables visible to this task host, with non-System
            ' variables first and System ones second.
            For Each var As Variable In _taskHost.Variables
                If Not var.Namespace = "System" Then
                    ' And binds tighter than Or: Incoming admits every variable, while Outgoing
                    ' and OutgoingAndIncoming admit only those that are not read-only.
                    If (mapDirection = Enums.AdvancedPackageMappingDirection.Outgoing OrElse mapDirection = Enums.AdvancedPackageMappingDirection.OutgoingAndIncoming) And Not var.ReadOnly Or mapDirection = Enums.AdvancedPackageMappingDirection.Incoming Then
                        SourcePackageVariableCombobox.Properties.Items.Add(var.Namespace & "::" & var.Name)
                    End If
                End If
            Next
            For Each var As Variable In _taskHost.Variables
                If var.Namespace = "System" Then
                    If (mapDirection = Enums.AdvancedPackageMappingDirection.Outgoing OrElse mapDirection = Enums.AdvancedPackageMappingDirection.OutgoingAndIncoming) And Not var.ReadOnly Or mapDirection = Enums.AdvancedPackageMappingDirection.Incoming Then
                        SourcePackageVariableCombobox.Properties.Items.Add(var.Namespace & "::" & var.Name)
                    End If
                End If
            Next

            If Me.SourcePackageVariableCombobox.Properties.Items.Count = 0 Then
                MessageHandler.ShowMessage(String.Format("There are not any variables available in the source package for this mapping direction or of '{0}' type to match to '{1}'.", sourceObjectDataType, sourceObjectName), "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
            End If
        Catch ex As Exception

            MessageBox.Show(ex.ToString)
        End Try

    End Sub

    Private Sub SourcePackageVariableCombobox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SourcePackageVariableCombobox.SelectedIndexChanged
        Try
            Dim targetSubstring = Me.SourcePackageVariableCombobox.Text.Substring(SourcePackageVariableCombobox.Text.IndexOf("::") + 2, SourcePackageVariableCombobox.Text.Length - SourcePackageVariableCombobox.Text.IndexOf("::") - 2)
            Dim sourceSubstring = Me.TargetPackageVariableCombobox.Text.Substring(TargetPackageVariableCombobox.Text.IndexOf("::") + 2, TargetPackageVariableCombobox.Text.Length - TargetPackageVariableCombobox.Text.IndexOf("::") - 2)
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Removes the first selected variable mapping after confirmation, rebinds the grid and
    ''' rebuilds the target list. Errors are ignored.
    ''' </summary>
    Private Sub DeleteMappingButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteMappingButton.Click
        Try
            If GridView1.GetSelectedRows.Length > 0 Then
                If MessageBox.Show("Are you sure you want to delete this mapping?", "Delete Mapping?", MessageBoxButtons.YesNo) = System.Windows.Forms.DialogResult.Yes Then
                    Dim rowHandle = GridView1.GetRow(GridView1.GetSelectedRows(0))
                    Dim mapping As MappingCollection.mappingRecord = CType(rowHandle, MappingCollection.mappingRecord)
                    Mappings.Remove(mapping)
                    Me.GridControl1.DataSource = Me.GetMappingsForType(Mappings, "Variable")
                    GridView1.RefreshData()
                    LoadVariables(_taskHost)
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Nothing is written unless ValidateForm returns no errors. On success the dialog closes with
    ''' OK.
    ''' </summary>
    Private Sub OkButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        Try

            Dim errorMessage As String = ValidateForm()

            If (errorMessage.Length > 0) Then
                MessageHandler.ShowMessage(errorMessage, "Cannot save task settings", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
                Exit Sub
            End If

            'Setting the properties of the underlying task host.

            Me._taskHost.Properties("PackagePath").SetValue(_taskHost, Me.PackagePathTextbox.Text)                 'child package path
            Me._taskHost.Properties("PackageLocation").SetValue(_taskHost, Me.PackageLocationComboBox.EditValue)   'child package location
            Me._taskHost.Properties("PackagePassword").SetValue(_taskHost, Me.PasswordTextbox.Text)                'password passed from text box
            Me._taskHost.Properties("Mappings").SetValue(_taskHost, Me.Mappings)                                   'mappings collection
            ' The execution mode and the 32-bit flag are saved only when a mode is chosen.
            ' Otherwise the previously stored values stay as they were.
            If (Not Me.CatalogExecutionModeLookupEdit.EditValue Is Nothing) Then
                Me._taskHost.Properties("CatalogExecutionMode").SetValue(_taskHost, Me.CatalogExecutionModeLookupEdit.EditValue)
                Me._taskHost.Properties("RunIn32BitMode").SetValue(_taskHost, RunIn32BitCheckbox.Checked)
            End If

            ' A missing or placeholder environment is saved as an empty string, which the
            ' constructor treats as "no environment".
            If Not Me.CatalogEnvironmentCombobox.Text Is Nothing AndAlso Not Me.CatalogEnvironmentCombobox.Text = SelectEnvironment Then
                Me._taskHost.Properties("CatalogEnvironment").SetValue(_taskHost, Me.CatalogEnvironmentCombobox.Text)
            Else
                Me._taskHost.Properties("CatalogEnvironment").SetValue(_taskHost, String.Empty)
            End If

            If (CInt(Me.PackageLocationComboBox.EditValue) <> Enums.SSISStorageLocation.File) Then
                ' The connection manager is stored by its ID, not its name, and only for non-File
                ' locations. For File, the earlier stored value is kept.
                Me._taskHost.Properties("ConnectionManager").SetValue(_taskHost, GetConnectionManagerByName(Me.ConnectionManagerCombobox.Text, mConnections).ID)
            End If

            Me.DialogResult = DialogResult.OK
            Me.Close()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Clears both connection lists before refilling them, so repeated calls do not duplicate
    ''' items. Target names come from the child package, if it is loaded, and source names come from
    ''' this package's connections.
    ''' </summary>
    Private Sub LoadConnections()
        Me.SourceConnectionCombobox.Properties.Items.Clear()
        Me.TargetConnectionCombobox.Properties.Items.Clear()

        If targetPackage IsNot Nothing Then
            For Each childConnection As ConnectionManager In targetPackage.Connections
                Me.TargetConnectionCombobox.Properties.Items.Add(childConnection.Name)
            Next
        End If

        Dim connectionEnumerator As ConnectionEnumerator = mConnections.GetEnumerator
        Dim connection As ConnectionManager
        While (connectionEnumerator.MoveNext)
            connection = connectionEnumerator.Current
            Me.SourceConnectionCombobox.Properties.Items.Add(connection.Name)
        End While
    End Sub

    ''' <summary>
    ''' Same flow as DeleteMappingButton_Click, but for the connection grid. After the removal, both
    ''' grids are rebound and the connection lists are refilled.
    ''' </summary>
    Private Sub DeleteConnectionButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteConnectionButton.Click
        Try
            If GridView2.GetSelectedRows.Length > 0 Then
                If MessageBox.Show("Are you sure you want to delete this mapping?", "Delete Mapping?", MessageBoxButtons.YesNo) = System.Windows.Forms.DialogResult.Yes Then
                    Dim rowHandle = GridView2.GetRow(GridView2.GetSelectedRows(0))
                    Dim mapping As MappingCollection.mappingRecord = CType(rowHandle, MappingCollection.mappingRecord)
                    Mappings.Remove(mapping)
                    LoadMappings()
                    GridView2.RefreshData()
                    LoadConnections()
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The connection manager is only relevant for non-File locations. This also runs when the
    ''' constructor assigns the location, so the enabled state matches the saved value.
    ''' </summary>
    Private Sub PackageLocationComboBox_EditValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PackageLocationComboBox.EditValueChanged
        Dim selectedLocation As Enums.SSISStorageLocation = CInt(Me.PackageLocationComboBox.EditValue)

        Me.ConnectionManagerLabel.Enabled = selectedLocation <> Enums.SSISStorageLocation.File
        Me.ConnectionManagerCombobox.Enabled = selectedLocation <> Enums.SSISStorageLocation.File

    End Sub

    Private Sub ExpressionsButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExpressionsButton.Click
        Try
            ShowExpressionsWindow(_taskHost)
        Catch ex As Exception

        End Try

    End Sub

#Region "---Save/Load Package---"

    ''' <summary>
    ''' Any change to the path enables choosing a direction and a target variable.
    ''' </summary>
    Private Sub PackagePathTextbox_EditValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PackagePathTextbox.EditValueChanged
        Try
            If Me.PackagePathTextbox.Text IsNot Nothing Then
                Me.MappingDirectionLookupEdit.Enabled = True
                Me.TargetPackageVariableCombobox.Enabled = True
            End If
        Catch
        End Try
    End Sub
    Private Sub PackagePathTextbox_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PackagePathTextbox.Leave
        'The leave event makes it easier to see errors in package paths as compared to the
        'uncertainty of placing this in the editvaluechanged event.

        Try
            ' For a changed path, the same check, load and reset run as after browsing to a file.
            ' This applies to both locations, so a server path such as "SRV01\Finance\Load", which
            ' has no extension, stops at the message.
            If (mCurrentPath <> PackagePathTextbox.Text) Then
                If Not (System.IO.Path.GetExtension(PackagePathTextbox.Text).ToUpper = ".DTSX") Then
                    MessageHandler.ShowMessage("You must choose a path to an SSIS package with an extension of DTSX.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
                    Exit Sub
                End If
                LoadTargetPackage(True)
                ClearMappings()
                LoadMappings()
                mCurrentPath = PackagePathTextbox.Text
            End If
        Catch ex As Exception

        End Try
    End Sub
#End Region
    ''' <summary>
    ''' A fixed help key, and assignments to it are ignored.
    ''' </summary>
    Protected Overrides Property HelpLinkURL() As String
        Get
            Return "taskfactory-help-advancedexecutepackage"
        End Get
        Set(ByVal value As String)

        End Set
    End Property



    ''' <summary>
    ''' The first click loads the child package if it is not loaded yet and then opens the filled
    ''' list. Later clicks behave normally.
    ''' </summary>
    Private Sub TargetPackageVariableCombobox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TargetPackageVariableCombobox.Click
        Try
            If targetPackage Is Nothing Then
                LoadTargetPackage(True)
                TargetPackageVariableCombobox.ShowPopup()
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Same lazy load as for the target variable list, but opening the connection list.
    ''' </summary>
    Private Sub TargetConnectionCombobox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TargetConnectionCombobox.Click
        Try
            If targetPackage Is Nothing Then
                LoadTargetPackage(True)
                TargetConnectionCombobox.ShowPopup()
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Choosing one of the two create-new entries opens the designer's connection service for an
    ''' ADO.NET SQL or OLE DB connection. It then reloads the list with the new connection's ID
    ''' selected. If nothing was created, the list returns to its first item.
    ''' </summary>
    Private Sub ConnectionManagerCombobox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ConnectionManagerCombobox.SelectedIndexChanged
        Try
            If (Me.ConnectionManagerCombobox.SelectedItem.ToString() = SelectConnectionManager) Then
                Exit Sub
            ElseIf (Me.ConnectionManagerCombobox.SelectedItem.ToString() = "<Create New ADO.net Connection>" OrElse Me.ConnectionManagerCombobox.SelectedItem.ToString() = "<Create New OLEDB Connection>") Then
                Dim id As String = String.Empty
                Dim dtsConnectionService As IDtsConnectionService = _
                TryCast(mServiceProvider.GetService(GetType(IDtsConnectionService)), IDtsConnectionService)

                If Not dtsConnectionService Is Nothing Then
                    'create the new connection
                    Dim newConnections As System.Collections.ArrayList = Nothing
                    If Me.ConnectionManagerCombobox.SelectedItem.ToString() = "<Create New ADO.net Connection>" Then
                        newConnections = _
                            dtsConnectionService.CreateConnection("ADO.NET:SQL")
                    Else
                        newConnections = _
                            dtsConnectionService.CreateConnection("OLEDB")
                    End If

                    If newConnections IsNot Nothing AndAlso newConnections.Count > 0 Then
                        'get the new connection 
                        Dim newConnection As ConnectionManager = TryCast(newConnections(0), ConnectionManager)
                        If Not newConnection Is Nothing Then

                            'and select it in the list
                            LoadDBConnectionManagersIntoCombobox(Me.ConnectionManagerCombobox, Me.mConnections, newConnection.ID)
                        Else
                            LoadDBConnectionManagersIntoCombobox(Me.ConnectionManagerCombobox, Me.mConnections, String.Empty)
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

    ''' <summary>
    ''' A direction change rebuilds the target variable list for that direction. If the package was
    ''' not loaded, it is loaded first, which fills the list once and then fills it again here.
    ''' </summary>
    Private Sub MappingDirectionLookupEdit_EditValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MappingDirectionLookupEdit.EditValueChanged
        Try
            Dim selectedDirection As Integer = CInt(MappingDirectionLookupEdit.EditValue)

            If targetPackage Is Nothing Then
                LoadTargetPackage(True)
                TargetPackageVariableCombobox.ShowPopup()
            End If
            Me.TargetPackageVariableCombobox.Enabled = True
            LoadVariables(_taskHost)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Enables or disables the catalog environment and execution mode controls and their labels
    ''' together.
    ''' </summary>
    Private Sub SetCatalogMode(value As Boolean)
        Me.CatalogEnvironmentLabel.Enabled = value
        Me.CatalogEnvironmentCombobox.Enabled = value
        Me.ExecutionModeLabel.Enabled = value
        Me.CatalogExecutionModeLookupEdit.Enabled = value
    End Sub

    Private Sub CatalogEnvironmentCombobox_Click(sender As Object, e As EventArgs) Handles CatalogEnvironmentCombobox.Click
    End Sub

    ''' <summary>
    ''' The 32-bit checkbox is shown only when the ThirtyTwoBit execution mode is chosen. Its value
    ''' is saved only when some mode is set.
    ''' </summary>
    Private Sub CatalogExecutionModeLookupEdit_EditValueChanged(sender As Object, e As EventArgs) Handles CatalogExecutionModeLookupEdit.EditValueChanged
        Dim executionMode As Enums.SsisCatalogExecutionMode = CInt(Me.CatalogExecutionModeLookupEdit.EditValue)
        Me.RunIn32BitCheckbox.Visible = (executionMode = Enums.SsisCatalogExecutionMode.ThirtyTwoBit)
    End Sub
End Class
End Namespace
