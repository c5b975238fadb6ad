' Edits the settings of a task, held in an SSIS TaskHost, that runs a child package: where the
' package is stored (file system, SQL Server or SSIS catalog), its path and password, the catalog
' execution mode and environment, and the mappings of parent variables or connections onto child
' variables, parameters or connections. The constructor copies the stored TaskHost properties into
' the controls. The event handlers then load the child package and fill the target and source
' combo boxes from it. A file system or SQL Server package goes into m_app, and a catalog
' package's metadata goes into _packageInfo. The add and delete handlers edit the shared Mappings
' list, which both grids display as filtered copies. OkButton_Click writes everything back to the
' TaskHost only when VerifyInfo returns an empty string.
Imports Microsoft.SqlServer.Dts.Runtime
Imports GarbeNix.TaskFactory.Creator
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors
Imports ZENMEFEN.TaskFactory.AdvancedDatabaseTask.Services
Imports System.Data.SqlClient
Imports Microsoft.SqlServer.Management.Smo
Imports Microsoft.SqlServer.Management.IntegrationServices
Imports Microsoft.SqlServer.Dts.Runtime.Design

Namespace AdvancedExecutePackageTask.UI
Public Class AdvancedExecutePackageForm
    Inherits BaseForm

    ''' <summary>
    ''' Task host being edited. Its named properties are read by the constructor and written by
    ''' OkButton_Click, and its Variables supply the source side of variable mappings.
    ''' </summary>
    Private m_th As TaskHost
    ''' <summary>
    ''' Parent connection managers. They are looked up by the name shown in
    ''' ConnectionManagerCombobox and listed as sources for connection mappings.
    ''' </summary>
    Private m_conns As Connections
    ''' <summary>
    ''' Child package loaded from the file system or SQL Server. Catalog storage does not set it.
    ''' While it is Nothing, the click and direction handlers call LoadChildPackage before using it.
    ''' </summary>
    Private m_app As Package
    ''' <summary>
    ''' Catalog package metadata set by GetPackage. Its Parameters and its parent project's
    ''' Parameters supply target names and data types when storage is the SSIS catalog.
    ''' </summary>
    Private _packageInfo As Microsoft.SqlServer.Management.IntegrationServices.PackageInfo
    ''' <summary>
    ''' Backing field for Mappings. It may stay Nothing until the Mappings getter first replaces it
    ''' with an empty list.
    ''' </summary>
    Private _mappings As IList(Of MappingCollection.mappingRecord)
    ''' <summary>
    ''' Path that was last loaded. PackagePathTextbox_Leave compares the textbox against it, so
    ''' leaving the box reloads the package and clears mappings only when the text really changed.
    ''' </summary>
    Private _prev_PackagePath As String = String.Empty
    ''' <summary>
    ''' Used only to obtain IDtsConnectionService when the user picks one of the
    ''' create-new-connection entries.
    ''' </summary>
    Private m_serviceProvider As IServiceProvider
    ''' <summary>
    ''' Placeholder first item of the environment combo. VerifyInfo, OkButton_Click and
    ''' LoadApiEnvironmentParameterInfo treat it the same as having no environment selected.
    ''' </summary>
    Private Const SelectEnvironment As String = "[Select Environment]"

    'Required by the Windows Form Designer
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Applies a skin, fills the three enum lookups and defaults storage to the file system. Only
    ''' when a non-empty PackagePath is already stored does it restore location, path, password,
    ''' catalog settings, environment and mappings from the TaskHost. Any failure hides the loading
    ''' indicator and shows the error text, so the form still opens with whatever was filled so far.
    ''' </summary>
    Public Sub New(ByVal taskHost As TaskHost, ByVal connections As Connections, ByVal serviceProvider As IServiceProvider)
        ' A skinning failure is swallowed so that look-and-feel problems can never stop the editor
        ' from opening.
        Try
            DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Black"
            DevExpress.Skins.SkinManager.EnableFormSkins()
            DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()
        Catch ex As Exception
        End Try

        InitializeComponent()

        ' Typed paths get file system suggestions. These help for file storage, while server and
        ' catalog paths are usually picked through the browse button.
        SetAutoCompleteMode(PackagePathTextbox, AutoCompleteSource.FileSystem, AutoCompleteMode.Suggest)
        ' DoEvents lets the loading indicator paint before the slower property reads and combo
        ' filling block the UI thread.
        ShowLoading(String.Empty, "")
        System.Windows.Forms.Application.DoEvents()

        Try
            m_th = taskHost
            m_conns = connections
            m_serviceProvider = serviceProvider

            ' With no task host, none of the lookups are filled and every control keeps its
            ' designer state.
            If m_th IsNot Nothing Then
                LoadComboBoxWithEnum(PackageLocationComboBox, GetType(Enums.SSISStorageLocation), "Select Storage Location")
                LoadComboBoxWithEnum(MappingDirectionLookupEdit, GetType(Enums.AdvancedPackageMappingDirection), "Select Mapping Direction Location")
                LoadComboBoxWithEnum(CatalogExecutionModeLookupEdit, GetType(Enums.SsisCatalogExecutionMode), "Select Execution Mode")

                ' Default for a new task. The stored PackageLocation replaces it further down when
                ' a package path was saved.
                PackageLocationComboBox.EditValue = Enums.SSISStorageLocation.File_System
                RunIn32BitCheckbox.Checked = Convert.ToBoolean(m_th.Properties("RunIn32BitMode").GetValue(m_th))

                ' The stored ConnectionManager value, or an empty string when none is stored, is
                ' passed to the helper as the entry to select. OkButton_Click saves the manager's
                ' ID here, not its name.
                If m_th.Properties("ConnectionManager").GetValue(m_th) IsNot Nothing AndAlso m_th.Properties("ConnectionManager").GetValue(m_th).ToString() <> String.Empty Then
                    LoadDBConnectionManagersIntoCombobox(ConnectionManagerCombobox, connections, m_th.Properties("ConnectionManager").GetValue(m_th).ToString())
                Else
                    LoadDBConnectionManagersIntoCombobox(ConnectionManagerCombobox, connections, String.Empty)
                End If

                ' Everything below restores a previously saved configuration, so a task with an
                ' empty PackagePath keeps the defaults set above.
                If m_th.Properties("PackagePath").GetValue(m_th) IsNot Nothing AndAlso m_th.Properties("PackagePath").GetValue(m_th).ToString() <> String.Empty Then
                    ' PackageLocation is stored as a number and converted back through CInt into
                    ' the enum. Setting EditValue also raises
                    ' PackageLocationComboBox_EditValueChanged, which enables or disables the
                    ' connection controls.
                    PackageLocationComboBox.EditValue = CType(CInt(m_th.Properties("PackageLocation").GetValue(m_th)), Enums.SSISStorageLocation)
                    PackagePathTextbox.Text = m_th.Properties("PackagePath").GetValue(m_th).ToString()
                    PasswordTextbox.Text = m_th.Properties("PackagePassword").GetValue(m_th).ToString()

                    ' Catalog controls are enabled only for catalog storage. The execution mode is
                    ' restored as a number in the same way as the location.
                    If CType(PackageLocationComboBox.EditValue, Enums.SSISStorageLocation) = Enums.SSISStorageLocation.SSIS_Catalog Then
                        ToggleCatalogOptions(True)
                        CatalogExecutionModeLookupEdit.EditValue = CType(CInt(m_th.Properties("CatalogExecutionMode").GetValue(m_th)), Enums.SsisCatalogExecutionMode)
                    End If

                    ' The saved environment becomes the combo's only item and is selected without
                    ' contacting the server. CatalogEnvironmentCombobox_Click later sees a single
                    ' item that is not the placeholder and loads the full list.
                    Dim catalogEnvironment As Object = m_th.Properties("CatalogEnvironment").GetValue(m_th)
                    If catalogEnvironment IsNot Nothing Then
                        Dim environmentName As String = catalogEnvironment.ToString()
                        If Not String.IsNullOrEmpty(environmentName) Then
                            CatalogEnvironmentCombobox.Properties.Items.Add(environmentName)
                            CatalogEnvironmentCombobox.SelectedIndex = 0
                        End If
                    End If

                    ' Recording the restored path keeps PackagePathTextbox_Leave from reloading
                    ' the package, which would also wipe the restored mappings through InitList.
                    _prev_PackagePath = PackagePathTextbox.Text
                    ' The stored Mappings value is cast to a List. A value of any other type
                    ' raises here and ends up in the catch below, leaving the grids unbound.
                    Mappings = CType(m_th.Properties("Mappings").GetValue(m_th), List(Of MappingCollection.mappingRecord))
                    ' Shows the restored records split by MappingType into the variable grid and
                    ' the connection grid.
                    BindGrids()
                End If

                HideLoading()
            End If
        Catch ex As Exception
            HideLoading()
            MessageHandler.ShowMessage("Could not load form. Error was " & ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Help topic key returned to the base form. The setter ignores any value assigned.
    ''' </summary>
    Protected Overrides Property HelpLinkURL As String
        Get
            Return "taskfactory-help-advancedexecutepackage"
        End Get
        Set(value As String)
        End Set
    End Property

    ''' <summary>
    ''' The getter creates an empty list on first read, so callers can Add or Remove without a null
    ''' check. Assigning Nothing is allowed, because the next read replaces it again.
    ''' </summary>
    Private Property Mappings As IList(Of MappingCollection.mappingRecord)
        Get
            If _mappings Is Nothing Then
                _mappings = New List(Of MappingCollection.mappingRecord)
            End If
            Return _mappings
        End Get
        Set(value As IList(Of MappingCollection.mappingRecord))
            _mappings = value
        End Set
    End Property

    ''' <summary>
    ''' Drops every mapping. Callers run it after a different package is chosen, because existing
    ''' records name objects of the previous package.
    ''' </summary>
    Private Sub InitList()
        Mappings = New List(Of MappingCollection.mappingRecord)
    End Sub

    ''' <summary>
    ''' Each grid gets a new filtered list that holds the same record instances as Mappings. Any
    ''' change to Mappings is therefore shown only after the DataSource is assigned again.
    ''' </summary>
    Private Sub BindGrids()
        GridControl1.DataSource = GetMappingType(Mappings, "Variable")

        GridControl2.DataSource = GetMappingType(Mappings, "Connection")
    End Sub

    ''' <summary>
    ''' Catalog counterpart of LoadVariableCombo. It fetches the package metadata, then lists
    ''' "$Package::name" for each package parameter followed by "$Project::name" for each project
    ''' parameter. The direction must be set but does not change the list. Any exception is
    ''' swallowed, leaving the combos as far as they were filled.
    ''' </summary>
    Private Sub LoadProjectParams()
        Try
            ' GetPackage runs before the direction check, so _packageInfo is refreshed even when
            ' the method returns early for lack of a direction.
            Dim childPackage = GetPackage()
            Me._packageInfo = childPackage
            Dim direction As Enums.AdvancedPackageMappingDirection
            If MappingDirectionLookupEdit.EditValue Is Nothing Then
                Return
            Else
                direction = CType(CInt(MappingDirectionLookupEdit.EditValue), Enums.AdvancedPackageMappingDirection)
            End If

            TargetPackageVariableCombobox.Properties.Items.Clear()
            TargetPackageVariableCombobox.EditValue = Nothing

            SourcePackageVariableCombobox.Properties.Items.Clear()

            ' CompareTo("") is non-zero for any non-empty text, so an empty path leaves the target
            ' list empty and leads to the message below.
            If PackagePathTextbox.Text.CompareTo("") <> 0 Then

                For Each var As Microsoft.SqlServer.Management.IntegrationServices.ParameterInfo In childPackage.Parameters
                    TargetPackageVariableCombobox.Properties.Items.Add("$Package::" + var.Name)
                Next

                ' The package's Parent is its project, whose parameters are offered after the
                ' package's own.
                Dim project As Microsoft.SqlServer.Management.IntegrationServices.ProjectInfo = childPackage.Parent
                For Each var As Microsoft.SqlServer.Management.IntegrationServices.ParameterInfo In project.Parameters
                    TargetPackageVariableCombobox.Properties.Items.Add("$Project::" + var.Name)
                Next
            End If

            ' The list can only be empty when the path is blank or neither the package nor the
            ' project has parameters.
            If TargetPackageVariableCombobox.Properties.Items.Count = 0 Then
                MessageHandler.ShowMessage("There are not any parameters available in the target package for this mapping direction.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
                Exit Sub
            End If
        Catch ex As Exception
            'best effort right now  
        End Try
    End Sub

    ''' <summary>
    ''' Fills the target combo for file system or SQL Server storage from the loaded child package.
    ''' The order is non-System variables, then package parameters as "$Package::name", then System
    ''' variables, so user variables appear first. The write direction lists every variable, the two
    ''' read directions list only variables that are not read-only, and parameters are listed for
    ''' every direction.
    ''' </summary>
    Private Sub LoadVariableCombo(ByVal host As TaskHost)

        ' Catalog storage has no m_app, so the parameter lists come from the catalog API instead.
        If CType(PackageLocationComboBox.EditValue, Enums.SSISStorageLocation) = Enums.SSISStorageLocation.SSIS_Catalog Then

            LoadProjectParams()
            Return
        End If
        ' With no direction chosen, nothing is cleared and the previous target list stays as it
        ' was.
        If Not (MappingDirectionLookupEdit.EditValue Is Nothing) Then

            Dim direction As Enums.AdvancedPackageMappingDirection
            direction = CType(CInt(MappingDirectionLookupEdit.EditValue), Enums.AdvancedPackageMappingDirection)

            TargetPackageVariableCombobox.Properties.Items.Clear()
            TargetPackageVariableCombobox.EditValue = Nothing

            SourcePackageVariableCombobox.Properties.Items.Clear()

            If PackagePathTextbox.Text.CompareTo("") <> 0 Then
                ' m_app must already be loaded. If it is Nothing, the loop below raises, and the
                ' Try of the calling handler or of LoadChildPackage catches it.
                Dim loadedPackage As Package = m_app

                For Each var As Microsoft.SqlServer.Dts.Runtime.Variable In loadedPackage.Variables
                    ' The System namespace is skipped in this pass and handled in the second loop,
                    ' so that system variables end up after user variables and parameters.
                    If var.Namespace <> "System" Then
                        If direction = Enums.AdvancedPackageMappingDirection.Write_Variable_To_Child_Package Then
                            TargetPackageVariableCombobox.Properties.Items.Add(var.Namespace + "::" + var.Name)
                        ElseIf (direction = Enums.AdvancedPackageMappingDirection.Read_Variable_Value_From_Child_Package OrElse direction = Enums.AdvancedPackageMappingDirection.Read_And_Write_Variable_From_Child_Package) Then
                            If Not var.ReadOnly Then
                                TargetPackageVariableCombobox.Properties.Items.Add((var.Namespace + "::") & var.Name)
                            End If

                        End If
                    End If

                Next

                ' Package parameters are added for every direction, without the read-only filter
                ' applied to variables.
                For Each var As Microsoft.SqlServer.Dts.Runtime.Parameter In loadedPackage.Parameters
                    TargetPackageVariableCombobox.Properties.Items.Add("$Package::" + var.Name)
                Next


                ' Second pass over the same collection, with the same direction filter, to append
                ' the System variables at the end of the list.
                For Each var As Microsoft.SqlServer.Dts.Runtime.Variable In loadedPackage.Variables
                    If var.Namespace = "System" Then
                        If direction = Enums.AdvancedPackageMappingDirection.Write_Variable_To_Child_Package Then
                            TargetPackageVariableCombobox.Properties.Items.Add(var.Namespace + "::" + var.Name)
                        ElseIf (direction = Enums.AdvancedPackageMappingDirection.Read_Variable_Value_From_Child_Package OrElse direction = Enums.AdvancedPackageMappingDirection.Read_And_Write_Variable_From_Child_Package) Then
                            If Not var.ReadOnly Then
                                TargetPackageVariableCombobox.Properties.Items.Add((var.Namespace + "::") & var.Name)
                            End If

                        End If
                    End If
                Next
            End If

            ' Shows a message when the list is empty, for example a read direction where every
            ' variable of the child package is read-only.
            If TargetPackageVariableCombobox.Properties.Items.Count = 0 Then
                MessageHandler.ShowMessage("There are not any variables available in the target package for this mapping direction.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
                Exit Sub
            End If

        End If
    End Sub

    ''' <summary>
    ''' Adds a variable mapping when a target, a source and a direction are all chosen. In
    ''' out-of-process catalog mode it refuses every direction whose numeric value is not 2. The
    ''' user then has to choose that direction or another execution mode. Exceptions are swallowed.
    ''' </summary>
    Private Sub AddMappingButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddMappingButton.Click
        Try
            If Not TargetPackageVariableCombobox.SelectedIndex = -1 AndAlso Not SourcePackageVariableCombobox.SelectedIndex = -1 Then
                If Not MappingDirectionLookupEdit.EditValue Is Nothing Then

                    If Not CInt(MappingDirectionLookupEdit.EditValue) = 2 Then

                        If CType(CatalogExecutionModeLookupEdit.EditValue, Enums.SsisCatalogExecutionMode) = Enums.SsisCatalogExecutionMode.OutOfProcess Then
                            MessageHandler.ShowMessage("Packages stored in the catalog and executed in 'out of process' mode can only have parameters written to the package. Because parameters cannot be altered at runtime the values will not change, therefore value of the parameter will be the same when the package is finished executing", "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
                            Exit Sub
                        End If

                    End If
                    ' Source and target are stored as the combo texts in "Namespace::Name" form,
                    ' with the direction enum. The MappingType "Variable" is what routes the
                    ' record to GridControl1.
                    Mappings.Add(New MappingCollection.mappingRecord With {.SourceObject = SourcePackageVariableCombobox.Text, .TargetObject = TargetPackageVariableCombobox.Text, .MappingDirection = CType(MappingDirectionLookupEdit.EditValue, Enums.AdvancedPackageMappingDirection), .MappingType = "Variable"})

                    ' The source combo stays disabled until a new target is picked.
                    ' TargetPackageVariableCombobox_SelectedIndexChanged enables it again and
                    ' refills it.
                    SourcePackageVariableCombobox.Enabled = False

                    GridControl1.DataSource = GetMappingType(Mappings, "Variable")

                    GridView1.RefreshData()
                    ' Rebuilding the target list also clears its selection, so the next mapping
                    ' starts from an empty choice.
                    LoadVariableCombo(m_th)
                End If
            End If

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Adds a connection mapping from the chosen target and parent connection manager names.
    ''' Connection mappings carry no direction and are tagged "Connection" for GridControl2. Errors
    ''' are shown to the user.
    ''' </summary>
    Private Sub AddConnectionButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddConnectionButton.Click
        Try
            If Not TargetConnectionCombobox.SelectedIndex = -1 AndAlso Not SourceConnectionCombobox.SelectedIndex = -1 Then

                Dim Mapping As New MappingCollection.mappingRecord

                Mapping.TargetObject = TargetConnectionCombobox.Text
                Mapping.SourceObject = SourceConnectionCombobox.Text
                Mapping.MappingType = "Connection"

                Mappings.Add(Mapping)
                BindGrids()

                SourceConnectionCombobox.Enabled = False

                GridControl2.DataSource = GetMappingType(Mappings, "Connection")
                GridView2.RefreshData()
                ' Refilling the source list from m_conns clears its selection as well.
                LoadDataSourceConnectionCombobox()
            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns a new list holding the records whose MappingType equals mappingtype exactly
    ''' (case-sensitive), keeping their order. For example, two "Variable" records and one
    ''' "Connection" record give two records for "Variable". No match gives an empty list, and a
    ''' Nothing input gives Nothing.
    ''' </summary>
    Private Function GetMappingType(ByVal mappingList As List(Of MappingCollection.mappingRecord), ByVal mappingtype As String) As List(Of MappingCollection.mappingRecord)
        If mappingList Is Nothing Then
            Return Nothing
        End If

        Dim newList As New List(Of MappingCollection.mappingRecord)
        For Each item As MappingCollection.mappingRecord In mappingList
            If item.MappingType = mappingtype Then
                newList.Add(item)
            End If
        Next
        Return newList
    End Function

    ''' <summary>
    ''' Fills the header labels and icon of the base form. The icon is read from the project
    ''' resources, and any failure is only shown as a message.
    ''' </summary>
    Private Sub ConnectionSample_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.TaskNameLabel.Text = "Advanced Execute Package Task"
            Me.TaskDescriptionLabel.Text = "Configure the properties below to execute a child package"

            IconPictureBox.Image = CType(My.Resources.ResourceManager.GetObject("AdvancedExecutePackage50x50"), System.Drawing.Image)

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
        End Try
    End Sub

    ''' <summary>
    ''' Collects one line, ending in CRLF, per problem found. An empty result means the settings can
    ''' be saved, which is the Length check in OkButton_Click. For example, catalog storage with a
    ''' blank path and no execution mode returns two lines.
    ''' </summary>
    Private Function VerifyInfo() As String
        Dim m_strReturn As String = String.Empty

        If PackagePathTextbox.Text.Trim.Length = 0 Then
            m_strReturn += "Please choose a package to execute." & vbCrLf
        End If

        ' Both the connection manager check and the execution mode check depend on this storage
        ' value.
        Dim sourceLocation As Enums.SSISStorageLocation = CType(PackageLocationComboBox.EditValue, Enums.SSISStorageLocation)

        If sourceLocation = Enums.SSISStorageLocation.SQL_Server OrElse sourceLocation = Enums.SSISStorageLocation.SSIS_Catalog Then
            ' Compared with the placeholder text, so only an untouched connection manager
            ' selection is reported.
            If ConnectionManagerCombobox.Text = SelectConnectionManager Then
                m_strReturn += "Please select a connection manager." & vbCrLf
            End If
        End If

        If sourceLocation = Enums.SSISStorageLocation.SSIS_Catalog Then
            If CatalogExecutionModeLookupEdit.EditValue Is Nothing Then
                m_strReturn += "Please choose a catalog execution mode." & vbCrLf
            End If
        End If

        ' The check runs once per mapping, so three "$Environment::" sources with no environment
        ' chosen add the same line three times.
        For Each map In Mappings
            If map.SourceObject.Contains("$Environment::") Then
                If Not String.IsNullOrEmpty(CatalogEnvironmentCombobox.Text) AndAlso CatalogEnvironmentCombobox.Text <> SelectEnvironment Then
                    Continue For
                Else
                    m_strReturn += "An environment variable is configured in the mapping but an environment has not been chosen. Please choose an environment." & vbCrLf
                End If
            End If
        Next


        Return m_strReturn
    End Function

    ''' <summary>
    ''' Resolves the catalog package named by the textbox. The path must have exactly four
    ''' backslash-separated segments after one leading backslash is dropped, for example
    ''' "\SSISDB\F\P\Pkg.dtsx" gives folder "F", project "P" and package "Pkg.dtsx". The first
    ''' segment is not used, and the lookup always goes to the "SSISDB" catalog.
    ''' </summary>
    Private Function GetPackage() As Microsoft.SqlServer.Management.IntegrationServices.PackageInfo
        Dim connectionManager As ConnectionManager = m_conns.Item(ConnectionManagerCombobox.Text)
        Dim name As String = PackagePathTextbox.Text.Trim()
        If name.StartsWith("\") Then
            name = name.Substring(1)
        End If

        ' Any other segment count throws, and the message names the expected shape.
        Dim parts = name.Split(New Char() {"\"c})
        'Check that package path contains catalog\folder\project\package
        If parts.Length <> 4 Then
            Throw New Exception("The path is invalid. Path should be catalog\folder\project\package")
        End If
        Dim folderName As String = parts(1)
        Dim projectName As String = parts(2)
        Dim packageName As String = parts(3)

        ' A SqlConnection builds the IntegrationServices object directly. Any other connection
        ' type falls back to an SMO Server created from the connection's DataSource. A Nothing
        ' connection raises when DataSource is read.
        Dim connection As System.Data.Common.DbConnection = SharedMethods.GetConnectionFromConnectionManager(m_conns.Item(ConnectionManagerCombobox.Text))
        Dim ssisServer As Microsoft.SqlServer.Management.IntegrationServices.IntegrationServices = Nothing

        If connection IsNot Nothing Then
            Dim sqlClientConnection As SqlConnection = TryCast(connection, SqlConnection)
            If sqlClientConnection IsNot Nothing Then
                ssisServer = New Microsoft.SqlServer.Management.IntegrationServices.IntegrationServices(sqlClientConnection)
            End If
        End If

        If ssisServer Is Nothing Then
            Dim smoServer As New Server(connection.DataSource)
            ssisServer = New Microsoft.SqlServer.Management.IntegrationServices.IntegrationServices(smoServer)
        End If

        ' Each step is an indexer lookup by name, so a missing folder, project or package fails at
        ' that step.
        Return ssisServer.Catalogs("SSISDB").Folders(folderName).Projects(projectName).Packages(packageName)
    End Function

    ''' <summary>
    ''' Resolves the server the same way as GetPackage and returns the "SSISDB" catalog itself, for
    ''' callers that need folders or environments rather than a single package.
    ''' </summary>
    Private Function GetCatalog(ByVal connectionManager As ConnectionManager) As Catalog
        Dim connection As System.Data.Common.DbConnection = SharedMethods.GetConnectionFromConnectionManager(connectionManager)
        Dim ssisServer As Microsoft.SqlServer.Management.IntegrationServices.IntegrationServices = Nothing

        Dim sqlClientConnection As SqlConnection

        If connection IsNot Nothing Then
            sqlClientConnection = TryCast(connection, SqlConnection)
            If sqlClientConnection IsNot Nothing Then
                'If success we are using the integrated security model
                ssisServer = New Microsoft.SqlServer.Management.IntegrationServices.IntegrationServices(sqlClientConnection)

            End If
        End If

        If ssisServer Is Nothing Then
            Dim smoServer = New Server(connection.DataSource)
            ' Create a new integration services object using the server smo
            '[Optional] Integration services has been initialized earlier using integrated security 
            ' or if we are using username/password we will initialize integration services again here.
            ssisServer = New Microsoft.SqlServer.Management.IntegrationServices.IntegrationServices(smoServer)
        End If

        Dim ssisCatalog As Catalog = ssisServer.Catalogs("SSISDB")
        'When you invoke IntegrationService, an integration services object is returned. An integration services object
        ' provides a set of collections that represent the object hierarchy in the server. Your major access to an integration project
        ' is from the Catalogs collection. CatalogCollection collection contains all SSISDB instances on the server. Currently SSISDB is the only 
        'database allowed for storing the integration project. Catalog object represents the database itself on a server. A catalog (SSISDB) object
        'contains folders. Each folder represents a logical unit within the catalog. A folder contains projects, environment objects, and other servers 
        ' related objects. You could retrieve the folder by either using a folder key or the folder name. You could also use a Catalog[folder_name] not a key
        'The folder key is composed of the folder name (a collection key). Each collection key is different depending on the collection It belongs to 
        Return ssisCatalog
    End Function

    ''' <summary>
    ''' Validates that the path has four segments, like GetPackage, then refills the environment
    ''' combo. The placeholder goes first, followed by one "Folder\Environment" entry for every
    ''' environment in every folder of the catalog, not only the package's own folder.
    ''' </summary>
    Private Sub LoadCatalogEnvironments(ByVal pathToPackage As String)
        Dim connectionManager As ConnectionManager = m_conns.Item(ConnectionManagerCombobox.Text)
        If pathToPackage.StartsWith("\") Then
            pathToPackage = pathToPackage.Substring(1)
        End If

        Dim parts = pathToPackage.Split(New Char() {"\"c})
        'Check that package path contains catalog\folder\project\package
        If parts.Length <> 4 Then
            Throw New Exception("The path is invalid. Path should be catalog\folder\project\package")
        End If
        Dim folderName As String = parts(1)

        Dim ssisCatalog = GetCatalog(connectionManager)
        Dim catalogFolder = ssisCatalog.Folders(folderName)

        ' Clearing and re-adding the placeholder keeps it at index 0.
        ' CatalogEnvironmentCombobox_Click relies on this to avoid loading the list again.
        CatalogEnvironmentCombobox.Properties.Items.Clear()

        CatalogEnvironmentCombobox.Properties.Items.Add(SelectEnvironment)

        For Each folder In ssisCatalog.Folders
            For Each envInfo In folder.Environments
                ' This "Folder\Environment" text is what OkButton_Click saves and what
                ' AdvancedExecuteShared.GetEnvironment later receives.
                CatalogEnvironmentCombobox.Properties.Items.Add(String.Format("{0}\{1}", folder.Name, envInfo.Name))
            Next
        Next

    End Sub

    ''' <summary>
    ''' Appends "$Environment::name" for each variable of the selected environment to targetCombo
    ''' without clearing it first, because the caller has already cleared it. No selection, or the
    ''' placeholder, adds nothing.
    ''' </summary>
    Private Sub LoadApiEnvironmentParameterInfo(ByVal targetCombo As DevExpress.XtraEditors.ComboBoxEdit)

        If CatalogEnvironmentCombobox.SelectedItem IsNot Nothing AndAlso Not CatalogEnvironmentCombobox.SelectedItem.ToString() = SelectEnvironment Then
            Dim env = AdvancedExecuteShared.GetEnvironment(CatalogEnvironmentCombobox.SelectedItem.ToString(), PackagePathTextbox.Text, m_conns, ConnectionManagerCombobox.Text)

            For Each item In env.Variables
                targetCombo.Properties.Items.Add(String.Format("{0}{1}", "$Environment::", item.Name))

            Next
        End If

    End Sub

    ''' <summary>
    ''' Loads the package according to the storage location and retries when the load error contains
    ''' the code checked below. It does so by asking for a password and calling itself with
    ''' loadSaveLoadMessage set to False, so the inner call only loads. The outer call then sets
    ''' success and, with its own flag True, refills the variable and connection lists. Errors are
    ''' shown as a message, and the loading indicator is hidden on every exit path.
    ''' </summary>
    Private Sub LoadChildPackage(Optional ByVal loadSaveLoadMessage As Boolean = True)
        Dim app = New Microsoft.SqlServer.Dts.Runtime.Application()

        Dim location = CType(PackageLocationComboBox.EditValue, Enums.SSISStorageLocation)

        Dim pathToPackage = PackagePathTextbox.Text.Trim()
        Dim success As Boolean = False

        ' Catalog options are disabled first, so only a successful catalog load enables them
        ' again.
        ToggleCatalogOptions(False)

        Try
            'loading package
            While Not success
                Try
                    ' The password is applied only when the textbox holds non-blank text.
                    If PasswordTextbox.Text.Trim.Length > 0 Then
                        app.PackagePassword = PasswordTextbox.Text

                    End If
                    ShowLoading(String.Empty, "Loading Package...")
                    If location = Enums.SSISStorageLocation.File_System Then
                        m_app = app.LoadPackage(pathToPackage, Nothing)
                    Else
                        ' Server storage cannot proceed without a real connection manager. The
                        ' Exit Sub still runs the outer Finally, which hides the loading
                        ' indicator.
                        If ConnectionManagerCombobox.Text = SelectConnectionManager Then
                            Dim result As DialogResult = MessageHandler.ShowMessage("Choose a connection manager.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
                            Exit Sub
                        End If

                        ' The catalog branch reads metadata into _packageInfo and fills the
                        ' environment list. It does not load a Package object and does not touch
                        ' m_app.
                        If location = Enums.SSISStorageLocation.SSIS_Catalog Then
                            Dim connectionManager As ConnectionManager = m_conns.Item(ConnectionManagerCombobox.Text)
                            Dim childPackage = GetPackage()
                            Me._packageInfo = childPackage
                            ToggleCatalogOptions(True)
                            LoadCatalogEnvironments(PackagePathTextbox.Text.Trim())
                        Else
                            Dim connectionManager As ConnectionManager = m_conns.Item(ConnectionManagerCombobox.Text)
                            ' The first segment, up to the first backslash, is removed and the
                            ' rest goes to LoadFromSqlServer2. For example, "MSDB\Folder\Pkg"
                            ' gives "Folder\Pkg". A path with no backslash makes Substring throw,
                            ' and the outer catch shows that error.
                            Dim folder As String = pathToPackage.Substring(0, pathToPackage.IndexOf("\"))
                            Dim packagePath As String = pathToPackage.Substring(folder.Length + 1)
                            ' The acquired connection is released in Finally, so a failed load
                            ' still returns it to its connection manager.
                            Dim serverConnection As Object = connectionManager.AcquireConnection(Nothing)
                            Try
                                m_app = app.LoadFromSqlServer2(packagePath, serverConnection, Nothing)
                            Finally
                                connectionManager.ReleaseConnection(serverConnection)
                            End Try
                        End If
                    End If

                    success = True

                Catch ex As Exception

                    ' Only errors whose message contains this code open the password dialog.
                    ' Cancelling it rethrows the error, and any other error is rethrown directly,
                    ' so the outer catch shows it.
                    If ex.Message.Contains("C0014037") Then
                        HideLoading()
                        Dim passwordDialog As New PasswordForm()
                        If passwordDialog.ShowDialog() = DialogResult.OK Then
                            PasswordTextbox.Text = passwordDialog.PasswordTextbox.Text
                            LoadChildPackage(False)
                            success = True

                        Else
                            Throw
                        End If

                    Else
                        Throw
                    End If
                End Try
            End While

            If loadSaveLoadMessage Then
                LoadVariableCombo(m_th)
                HideLoading()
                LoadDataSourceConnectionCombobox()
            End If

        Catch exc As Exception
            MessageHandler.ShowMessage("An error occurred while loading the package: " & exc.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
        Finally
            ' Runs after success, after an error, and after the early Exit Sub, so the loading
            ' indicator never stays on screen.
            HideLoading()
        End Try

    End Sub

    ''' <summary>
    ''' Browse button. For file system storage it opens a .dtsx file dialog, and for server or
    ''' catalog storage it opens the MSDBFolderList picker bound to the chosen connection manager.
    ''' After a selection the package is loaded, all mappings are cleared and both grids are
    ''' rebound.
    ''' </summary>
    Private Sub PackagePathTextbox_ButtonPressed(ByVal sender As System.Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles PackagePathTextbox.ButtonPressed
        If CType(PackageLocationComboBox.EditValue, Enums.SSISStorageLocation) = Enums.SSISStorageLocation.File_System Then
            Dim fd As OpenFileDialog = New OpenFileDialog

            fd.DefaultExt = "dtsx"
            fd.Filter = "SSIS Packages (*.dtsx)|*.dtsx"
            fd.Multiselect = False


            If fd.ShowDialog() = DialogResult.OK Then

                PackagePathTextbox.Text = fd.FileName

                ' A file without a .dtsx extension stops here before loading, and
                ' _prev_PackagePath keeps its old value.
                If Not System.IO.Path.GetExtension(PackagePathTextbox.Text).ToUpper = ".DTSX" Then
                    MessageHandler.ShowMessage("You must choose a path to an SSIS package with an extension of DTSX.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
                    Exit Sub
                End If

                ' The package is loaded before the mappings are cleared. _prev_PackagePath is
                ' updated afterwards, so the Leave handler does not load the same path a second
                ' time.
                LoadChildPackage(True)
                InitList()
                BindGrids()

                _prev_PackagePath = PackagePathTextbox.Text
            End If
        Else
            ' Both server and catalog browsing need a real connection manager to reach the server.
            If ConnectionManagerCombobox.Text = SelectConnectionManager Then
                MessageHandler.ShowMessage("Choose a connection manager.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
                Exit Sub
            End If

            'displaying the browse selection dialog box
            Try
                Dim selection As MSDBFolderList = New MSDBFolderList


                selection.ConnectionInfo = New ConnectionInfo()


                Dim conn As System.Data.Common.DbConnection = Nothing
                Dim connCM As ConnectionManager = Nothing

                Try
                    ' Catalog browsing also passes the DbConnection to the picker. Both branches
                    ' pass the acquired connection and set the server and database taken from the
                    ' connection manager.
                    If CType(PackageLocationComboBox.EditValue, Enums.SSISStorageLocation) = Enums.SSISStorageLocation.SSIS_Catalog Then
                        selection.ConnectionInfo.ConnectionLocationType = enumConnectionLocationType.Catalog

                        connCM = m_conns(ConnectionManagerCombobox.Text)
                        conn = SharedMethods.GetConnectionFromConnectionManager(connCM)


                        selection.ConnectionInfo.ConnectionManager = connCM.AcquireConnection(Nothing)
                        selection.ConnectionInfo.DBConnection = conn
                        selection.PackageLocation = enumConnectionLocationType.Catalog
                        selection.ConnectionInfo.SetConnectionInfo(conn.DataSource, String.Empty, String.Empty, False, conn.Database, "")
                    Else
                        selection.ConnectionInfo.ConnectionLocationType = enumConnectionLocationType.SQLSERVER

                        connCM = m_conns(ConnectionManagerCombobox.Text)
                        conn = SharedMethods.GetConnectionFromConnectionManager(connCM)

                        selection.ConnectionInfo.ConnectionManager = connCM.AcquireConnection(Nothing)
                        selection.PackageLocation = enumConnectionLocationType.SQLSERVER
                        selection.ConnectionInfo.SetConnectionInfo(conn.DataSource, String.Empty, String.Empty, False, conn.Database, "")
                    End If
                Catch ex As Exception
                    ' Any failure while preparing the connection shows this message and leaves
                    ' before the picker opens.
                    Dim result As DialogResult = MessageHandler.ShowMessage(String.Format("Could not connect to '{0}'. Verify the server is running", ConnectionManagerCombobox.Text), "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
                    Exit Sub 'dont get picky if we can't populate the dialog box
                End Try


                selection.ShowPackage = True

                If selection.ShowDialog() = Windows.Forms.DialogResult.OK Then

                    PackagePathTextbox.Text = selection.SelectedPath
                    LoadChildPackage(True)
                    InitList()
                    BindGrids()
                End If

                ' This runs even when the picker is cancelled, so the stored path matches whatever
                ' the textbox now holds.
                _prev_PackagePath = PackagePathTextbox.Text
            Catch exc As Exception
                MessageHandler.ShowMessage(exc.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
            Finally
                HideLoading()
            End Try

        End If

    End Sub

    ''' <summary>
    ''' When a target is chosen, the text is split on "::" into scope and name, and its data type is
    ''' looked up. For a catalog package the scope "$Project" uses project parameters and anything
    ''' else uses package parameters. Otherwise the name is looked up in m_app.Variables. The source
    ''' combo is then filled from the parent task host's variables in this order: non-System
    ''' variables, then $Project/$Package entries for the read direction only, then environment
    ''' variables, then System variables. The data type is used only in the empty-list message.
    ''' </summary>
    Private Sub TargetPackageVariableCombobox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TargetPackageVariableCombobox.SelectedIndexChanged
        Try
            ' For example, "$Package::Count" splits into "$Package" and "Count". Text without "::"
            ' yields a single element, so reading the second element raises and the catch shows
            ' the exception.
            Dim values As String() = TargetPackageVariableCombobox.Text.Split(New String() {"::"}, StringSplitOptions.None)
            Dim direction As Enums.AdvancedPackageMappingDirection
            Dim targetParam As String = values(1)
            Dim targetScope As String = values(0)
            Dim dataType As TypeCode

            If CType(PackageLocationComboBox.EditValue, Enums.SSISStorageLocation) = Enums.SSISStorageLocation.SSIS_Catalog Then
                'we are usinga project, check scope project or package.
                Select Case targetScope
                    Case "$Project"
                        dataType = _packageInfo.Parent.Parameters(targetParam).DataType
                    Case Else
                        dataType = _packageInfo.Parameters(targetParam).DataType
                End Select
            Else
                dataType = m_app.Variables(targetParam).DataType
            End If

            direction = CType(CInt(MappingDirectionLookupEdit.EditValue), Enums.AdvancedPackageMappingDirection)
            SourcePackageVariableCombobox.Properties.Items.Clear()
            SourcePackageVariableCombobox.Enabled = True

            'Add items to dropdownlist

            For Each var As Microsoft.SqlServer.Dts.Runtime.Variable In m_th.Variables

                If var.Namespace <> "System" Then
                    ' And binds tighter than Or, so this reads as: (write or read-and-write, and
                    ' the variable is not read-only) or read. The read direction therefore accepts
                    ' read-only variables.
                    If ((direction = Enums.AdvancedPackageMappingDirection.Write_Variable_To_Child_Package OrElse direction = Enums.AdvancedPackageMappingDirection.Read_And_Write_Variable_From_Child_Package) And Not var.ReadOnly) Or (direction = Enums.AdvancedPackageMappingDirection.Read_Variable_Value_From_Child_Package) Then

                        SourcePackageVariableCombobox.Properties.Items.Add(var.Namespace + "::" + var.Name)


                    End If
                End If
            Next

            For Each var As Microsoft.SqlServer.Dts.Runtime.Variable In m_th.Variables
                ' Parent variables in the $Project or $Package namespace become sources only when
                ' the direction is read from child.
                If var.Namespace = "$Project" OrElse var.Namespace = "$Package" Then
                    If direction = Enums.AdvancedPackageMappingDirection.Read_Variable_Value_From_Child_Package Then
                        SourcePackageVariableCombobox.Properties.Items.Add(var.Namespace + "::" + var.Name)
                    End If
                End If
            Next

            ' Environment variables are inserted after parameters and before System variables.
            LoadApiEnvironmentParameterInfo(SourcePackageVariableCombobox)

            'Add system vars
            For Each var As Microsoft.SqlServer.Dts.Runtime.Variable In m_th.Variables

                If var.Namespace = "System" Then
                    ' Same direction and read-only filter as the first pass, applied to the System
                    ' namespace.
                    If ((direction = Enums.AdvancedPackageMappingDirection.Write_Variable_To_Child_Package OrElse direction = Enums.AdvancedPackageMappingDirection.Read_And_Write_Variable_From_Child_Package) And Not var.ReadOnly) Or direction = Enums.AdvancedPackageMappingDirection.Read_Variable_Value_From_Child_Package Then
                        SourcePackageVariableCombobox.Properties.Items.Add(var.Namespace + "::" + var.Name)

                    End If
                End If
            Next

            If SourcePackageVariableCombobox.Properties.Items.Count = 0 Then
                MessageHandler.ShowMessage(String.Format("There are not any variables available in the source package for this mapping direction or of '{0}' type to match to '{1}'. If you're using Parameters, please note that they are 'Read Only' and cannot be used to read values from a child package. Parameters can only be used to send values to child packages.", dataType, targetParam), "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.ToString())
        End Try


    End Sub

    ''' <summary>
    ''' Extracts the part after "::" from both combos. For "User::Count", IndexOf gives 4, so
    ''' Substring(6, 11 - 4 - 2) returns "Count". Exceptions, such as from empty text, are
    ''' swallowed.
    ''' </summary>
    Private Sub SourcePackageVariableCombobox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SourcePackageVariableCombobox.SelectedIndexChanged

        Dim SourceName As String
        Dim TargetName As String

        Try


            SourceName = SourcePackageVariableCombobox.Text.Substring((SourcePackageVariableCombobox.Text.IndexOf("::") + 2), SourcePackageVariableCombobox.Text.Length - SourcePackageVariableCombobox.Text.IndexOf("::") - 2)

            TargetName = TargetPackageVariableCombobox.Text.Substring((TargetPackageVariableCombobox.Text.IndexOf("::") + 2), TargetPackageVariableCombobox.Text.Length - TargetPackageVariableCombobox.Text.IndexOf("::") - 2)
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Removes the first selected variable mapping after confirmation. The grid row is the same
    ''' record instance held in Mappings, which is what Remove receives. The grid and the target
    ''' list are then rebuilt. Exceptions are swallowed.
    ''' </summary>
    Private Sub DeleteMappingButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteMappingButton.Click
        Try
            If GridView1.GetSelectedRows.Length > 0 Then
                If MessageBox.Show("Are you sure you want to delete this mapping?", "Delete Mapping?", MessageBoxButtons.YesNo) = DialogResult.Yes Then
                    Dim mapping As MappingCollection.mappingRecord = DirectCast(GridView1.GetRow(GridView1.GetSelectedRows(0)), MappingCollection.mappingRecord)
                    Mappings.Remove(mapping)

                    GridControl1.DataSource = GetMappingType(Mappings, "Variable")

                    GridView1.RefreshData()
                    LoadVariableCombo(m_th)

                End If
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Saves only when VerifyInfo returns nothing. Otherwise its lines are shown and the form stays
    ''' open. The execution mode and the 32-bit flag are written only when a mode is set. A
    ''' placeholder environment is stored as an empty string. The connection manager ID is stored
    ''' only for storage other than the file system. Success sets DialogResult to OK and closes the
    ''' form.
    ''' </summary>
    Private Sub OkButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        Try

            Dim info As String = VerifyInfo()
            If info.Length > 0 Then
                Dim result As DialogResult = MessageHandler.ShowMessage(info, "Cannot save task settings", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)

            Else
                m_th.Properties("PackagePath").SetValue(m_th, PackagePathTextbox.Text)
                m_th.Properties("PackageLocation").SetValue(m_th, PackageLocationComboBox.EditValue)
                m_th.Properties("PackagePassword").SetValue(m_th, PasswordTextbox.Text)
                ' The Mappings list instance itself is handed to the task host property.
                m_th.Properties("Mappings").SetValue(m_th, Mappings)
                If Not CatalogExecutionModeLookupEdit.EditValue Is Nothing Then
                    m_th.Properties("CatalogExecutionMode").SetValue(m_th, CatalogExecutionModeLookupEdit.EditValue)
                    m_th.Properties("RunIn32BitMode").SetValue(m_th, RunIn32BitCheckbox.Checked)

                End If

                If Not CatalogEnvironmentCombobox.Text Is Nothing AndAlso CatalogEnvironmentCombobox.Text <> SelectEnvironment Then
                    m_th.Properties("CatalogEnvironment").SetValue(m_th, CatalogEnvironmentCombobox.Text)
                Else
                    m_th.Properties("CatalogEnvironment").SetValue(m_th, String.Empty)
                End If
                If Not CType(PackageLocationComboBox.EditValue, Enums.SSISStorageLocation) = Enums.SSISStorageLocation.File_System Then
                    ' The ID, not the display name, is stored. The constructor passes the stored
                    ' value back to LoadDBConnectionManagersIntoCombobox to select the entry
                    ' again.
                    m_th.Properties("ConnectionManager").SetValue(m_th, GetConnectionManagerByName(ConnectionManagerCombobox.Text, m_conns).ID)
                End If
                Me.DialogResult = Windows.Forms.DialogResult.OK

                Me.Close()
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message)
        End Try

    End Sub

#Region "Connection Manager Mapping Listener"

    ''' <summary>
    ''' Lists every parent connection manager by name, whatever its type. Clearing first also resets
    ''' the current selection.
    ''' </summary>
    Private Sub LoadDataSourceConnectionCombobox()
        SourceConnectionCombobox.Properties.Items.Clear()

        For Each CM As ConnectionManager In m_conns
            SourceConnectionCombobox.Properties.Items.Add(CM.Name)
        Next

    End Sub

    ''' <summary>
    ''' Removes the first selected connection mapping after confirmation, by the same instance
    ''' lookup as variable mappings. BindGrids then rebuilds both grids, and the source list is
    ''' refilled. Exceptions are swallowed.
    ''' </summary>
    Private Sub DeleteConnectionButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteConnectionButton.Click
        Try

            If GridView2.GetSelectedRows.Length > 0 Then

                If MessageBox.Show("Are you sure you want to delete this mapping?", "Delete Mapping?", MessageBoxButtons.YesNo) = DialogResult.Yes Then

                    Dim mapping As MappingCollection.mappingRecord = DirectCast(GridView2.GetRow(GridView2.GetSelectedRows(0)), MappingCollection.mappingRecord)
                    Mappings.Remove(mapping)

                    BindGrids()
                    GridView2.RefreshData()
                    LoadDataSourceConnectionCombobox()
                End If
            End If
        Catch ex As Exception
        End Try


    End Sub

    ''' <summary>
    ''' Enables the connection manager controls for every storage other than the file system, and
    ''' the execution mode only for the catalog. Changing storage here neither reloads the package
    ''' nor clears the mappings.
    ''' </summary>
    Private Sub PackageLocationComboBox_EditValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles PackageLocationComboBox.EditValueChanged
        Dim selectedItem As Enums.SSISStorageLocation = CType(PackageLocationComboBox.EditValue, Enums.SSISStorageLocation)
        ConnectionManagerLabel.Enabled = Not selectedItem = Enums.SSISStorageLocation.File_System
        ConnectionManagerCombobox.Enabled = Not selectedItem = Enums.SSISStorageLocation.File_System
        CatalogExecutionModeLookupEdit.Enabled = selectedItem = Enums.SSISStorageLocation.SSIS_Catalog

    End Sub

    ''' <summary>
    ''' Opens the expressions editor for the task host. Any failure is swallowed.
    ''' </summary>
    Private Sub ExpressionsButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ExpressionsButton.Click
        Try
            ShowExpressionsWindow(m_th)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Enables the direction and target combos once the path text changes, so a mapping can be
    ''' started before the package is loaded.
    ''' </summary>
    Private Sub PackagePathTextbox_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PackagePathTextbox.EditValueChanged
        Try
            If Not PackagePathTextbox.Text Is Nothing Then
                MappingDirectionLookupEdit.Enabled = True
                TargetPackageVariableCombobox.Enabled = True
            End If
        Catch ex As Exception
            'dont do anything, user did not choose project
        End Try

    End Sub

    ''' <summary>
    ''' Reloads only when the text differs from the last loaded path. A non-.dtsx path warns and
    ''' leaves _prev_PackagePath unchanged, so the next time focus leaves the box it warns again.
    ''' Catalog paths go through the same check, so "\SSISDB\F\P\Pkg.dtsx" passes because its
    ''' extension is ".dtsx".
    ''' </summary>
    Private Sub PackagePathTextbox_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles PackagePathTextbox.Leave
        Try
            If Not _prev_PackagePath = PackagePathTextbox.Text Then
                Dim result As DialogResult

                'check if has package extension
                If Not System.IO.Path.GetExtension(PackagePathTextbox.Text).ToUpper = ".DTSX" Then
                    result = MessageHandler.ShowMessage("You must choose a path to an SSIS package with an extension of DTSX.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
                    Exit Sub
                End If

                LoadChildPackage(True)
                ' Clears the mappings after the new package loads, because they refer to the
                ' previous package.
                InitList()
                BindGrids()
                _prev_PackagePath = PackagePathTextbox.Text
            End If
        Catch
            'no sense showing an error, user is probably in the middle of typing the path.
        End Try
    End Sub

    ''' <summary>
    ''' Loads the package on first click when nothing is loaded for the current storage type. The
    ''' file or SQL Server branch also opens the target drop-down. Errors are swallowed.
    ''' </summary>
    Private Sub TargetPackageVariableCombobox_Click(sender As Object, e As EventArgs) Handles TargetPackageVariableCombobox.Click
        Try
            If CType(PackageLocationComboBox.EditValue, Enums.SSISStorageLocation) = Enums.SSISStorageLocation.SSIS_Catalog Then
                If _packageInfo Is Nothing Then
                    LoadChildPackage(True)
                End If
            Else
                If m_app Is Nothing Then
                    LoadChildPackage(True)
                    TargetPackageVariableCombobox.ShowPopup()
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Performs the same lazy load as the target variable combo when the connection target combo is
    ''' clicked, including opening the variable target drop-down in the non-catalog branch.
    ''' </summary>
    Private Sub TargetConnectionCombobox_Click(sender As Object, e As EventArgs) Handles TargetConnectionCombobox.Click
        Try
            If CType(PackageLocationComboBox.EditValue, Enums.SSISStorageLocation) = Enums.SSISStorageLocation.SSIS_Catalog Then
                If _packageInfo Is Nothing Then
                    LoadChildPackage(True)
                End If
            Else
                If m_app Is Nothing Then
                    LoadChildPackage(True)
                    TargetPackageVariableCombobox.ShowPopup()
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' The placeholder selection is ignored. Either create-new entry opens the designer's
    ''' connection dialog, for an ADO.NET SQL or an OLEDB manager. The combo is then reloaded and
    ''' selects the new manager by ID, or selects nothing when the dialog returns no manager. Errors
    ''' are shown to the user.
    ''' </summary>
    Private Sub ConnectionManagerCombobox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ConnectionManagerCombobox.SelectedIndexChanged
        Try
            If ConnectionManagerCombobox.SelectedItem.ToString() = SelectConnectionManager Then
                Return
            ElseIf ConnectionManagerCombobox.SelectedItem.ToString() = "<Create New ADO.net Connection>" OrElse ConnectionManagerCombobox.SelectedItem.ToString() = "<Create New OLEDB Connection>" Then
                'should only be reached with a connectionmanager target
                Dim cmName As String = String.Empty


                ' When the service provider has no IDtsConnectionService, nothing happens and the
                ' create-new entry stays selected.
                Dim ConnSvc As IDtsConnectionService = TryCast(m_serviceProvider.GetService(GetType(IDtsConnectionService)), IDtsConnectionService)
                If ConnSvc IsNot Nothing Then
                    Dim conArry As ArrayList = Nothing
                    If ConnectionManagerCombobox.SelectedItem.ToString() = "<Create New ADO.net Connection>" Then
                        conArry = ConnSvc.CreateConnection("ADO.NET:SQL")
                    Else
                        conArry = ConnSvc.CreateConnection("OLEDB")
                    End If

                    If Not conArry Is Nothing AndAlso conArry.Count > 0 Then
                        Dim cm As ConnectionManager = TryCast(conArry(0), ConnectionManager)
                        If cm IsNot Nothing Then
                            Me.LoadDBConnectionManagersIntoCombobox(ConnectionManagerCombobox, m_conns, cm.ID)
                        Else
                            Me.LoadDBConnectionManagersIntoCombobox(ConnectionManagerCombobox, m_conns, String.Empty)
                        End If
                    Else
                        'Set the selected index that way event fires, user cancelled out of creating a connection.
                        ConnectionManagerCombobox.SelectedIndex = 0
                    End If

                End If
            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' A new direction changes which target variables qualify. The handler therefore loads the
    ''' package if none is loaded for the current storage, enables the target combo and rebuilds its
    ''' list. Exceptions are swallowed.
    ''' </summary>
    Private Sub MappingDirectionLookupEdit_EditValueChanged(sender As Object, e As EventArgs) Handles MappingDirectionLookupEdit.EditValueChanged
        Try
            Dim direction As Enums.AdvancedPackageMappingDirection
            direction = CType(CInt(MappingDirectionLookupEdit.EditValue), Enums.AdvancedPackageMappingDirection)

            If CType(PackageLocationComboBox.EditValue, Enums.SSISStorageLocation) = Enums.SSISStorageLocation.SSIS_Catalog Then
                If _packageInfo Is Nothing Then
                    LoadChildPackage(True)
                End If
            Else
                If m_app Is Nothing Then
                    LoadChildPackage(True)
                    TargetPackageVariableCombobox.ShowPopup()
                End If
            End If

            TargetPackageVariableCombobox.Enabled = True
            LoadVariableCombo(m_th)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Switches the environment and execution mode controls together. The constructor calls it for
    ''' a restored catalog package, and LoadChildPackage calls it when a catalog load succeeds.
    ''' </summary>
    Private Sub ToggleCatalogOptions(ByVal enabled As Boolean)

        CatalogEnvironmentLabel.Enabled = enabled
        CatalogEnvironmentCombobox.Enabled = enabled


        ExecutionModeLabel.Enabled = enabled
        CatalogExecutionModeLookupEdit.Enabled = enabled

    End Sub

    ''' <summary>
    ''' Loads the environment list from the server when the combo is empty or holds only a single
    ''' restored name. For example, a restored "F\Prod" gives one item that is not the placeholder,
    ''' so the list is reloaded. AndAlso binds tighter than OrElse here. Once the placeholder is at
    ''' index 0, later clicks do not reload.
    ''' </summary>
    Private Sub CatalogEnvironmentCombobox_Click(sender As Object, e As EventArgs) Handles CatalogEnvironmentCombobox.Click
        Try
            If CatalogEnvironmentCombobox.Properties.Items.Count = 0 OrElse CatalogEnvironmentCombobox.Properties.Items.Count = 1 AndAlso CatalogEnvironmentCombobox.Properties.Items(0).ToString() <> SelectEnvironment Then
                LoadCatalogEnvironments(PackagePathTextbox.Text)
                CatalogEnvironmentCombobox.ShowPopup()
            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' The 32-bit checkbox is shown only for out-of-process catalog execution. OkButton_Click still
    ''' saves the flag whenever an execution mode is set.
    ''' </summary>
    Private Sub CatalogExecutionModeLookupEdit_EditValueChanged(sender As Object, e As EventArgs) Handles CatalogExecutionModeLookupEdit.EditValueChanged
        Dim selectedItem As Enums.SsisCatalogExecutionMode = CType(CatalogExecutionModeLookupEdit.EditValue, Enums.SsisCatalogExecutionMode)
        RunIn32BitCheckbox.Visible = selectedItem = Enums.SsisCatalogExecutionMode.OutOfProcess
    End Sub

End Class
End Namespace
