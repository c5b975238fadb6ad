' A base dialog for SSIS task and component editors, built on WinForms and DevExpress, holding the
' plumbing they share. On Load it hooks mouse-enter and focus events across the whole control tree
' so that each control's Tag text appears in the help panel. It also sets the edition caption and
' help link from the licensing state and from the subclass's overridable flags, and appends a
' version to the title. The remaining helpers fill combo boxes and lookup editors with package
' variables, connection managers, input columns and table names; several of them put fixed
' placeholder entries first, so index 0 means nothing is chosen. Shared members manage one loading
' window that every instance reuses.
#Region "Imports statements"

Imports System.ComponentModel
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports System.IO
Imports System.Data
Imports System.Reflection
Imports DevExpress.XtraEditors

#End Region

''' <summary>
''' Subclasses must give HelpLinkURL, IsFreeTask and IsProTask their values before the Load event,
''' because SetupHelpPanel reads them only once, during Load.
''' </summary>
Public Class BaseForm

#Region "Fields/properties"
    'Connection manager string constants
    Protected Const SelectConnectionManager As String = "<Select Connection Manager>"
    Protected Const CreateNewConnectionManager As String = "<Create New Connection Manager...>"
    Protected Const CreateLocalFileConnectionManager As String = "<Create New FILE Connection...>"
    Protected Const CreateLocalFlatfileConnectionManager As String = "<Create New FLATFILE Connection...>"

    'Variable constants
    Protected Const CreateNewVariable As String = "<Create New Variable...>"
    ''' <summary>
    ''' Always the first item added by LoadVariablesIntoComboBox, so SelectedIndex 0 selects it when
    ''' no default is given.
    ''' </summary>
    Protected Const SelectNewVariable As String = "<Select Variable>"

    ''' <summary>
    ''' SetupHelpPanel appends the subclass's help id and the application version to this base.
    ''' </summary>
    Private Const HelpLinkBase As String = "http://www.vendor.example/pages/?src=taskfactory-help&id="
    ''' <summary>
    ''' An empty help id leaves the help panel's link unset; with both flags False, the Standard
    ''' edition captions are chosen.
    ''' </summary>
    Private mHelpLinkUrl As String = String.Empty
    Private mIsFreeTask As Boolean = False
    Private mIsProTask As Boolean = False
    ''' <summary>
    ''' Shared, so LoadingWindow creates a single loading form lazily and every form and the shared
    ''' show/hide helpers use that same instance.
    ''' </summary>
    Private Shared FormLoading As Form = Nothing
#End Region

#Region "Constructor"
    Public Sub New()
        ' Runs before InitializeComponent, so the skin is already in place when the designer-built
        ' controls are created.
        ControlsHelper.InitSkin()
        InitializeComponent()
    End Sub
#End Region


#Region "Helpers"
    ''' <summary>
    ''' Returns OfflineMode from the first component whose runtime type name is exactly "Package" in
    ''' the container where the manager is sited. Returns False when the manager is Nothing, is not
    ''' sited, or no such component exists.
    ''' </summary>
    Protected Function IsPackageInOfflineMode(ByVal manager As ConnectionManager) As Boolean

        If manager Is Nothing Then Return False

        ' Site is Nothing when the connection manager is not hosted in a design container, and
        ' then there are no components to search.
        If manager.Site IsNot Nothing Then
            For Each sitecoll As Object In manager.Site.Container.Components
                Dim m_Objectclass As System.ComponentModel.IComponent = CType(sitecoll, System.ComponentModel.IComponent)
                If m_Objectclass.GetType().Name = "Package" Then
                    Dim m_ThisPackage As Package = CType(m_Objectclass, Package)
                    Return m_ThisPackage.OfflineMode
                End If
            Next
        End If
        Return False

    End Function
#End Region

#Region "UI Stuff"

    ''' <summary>
    ''' An error in InitUi is reported in a message box instead of escaping the Load event.
    ''' </summary>
    Private Sub BaseForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            InitUi()
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Each call attaches the handlers again and appends another version suffix to Text, so
    ''' repeated calls stack both.
    ''' </summary>
    Public Sub InitUi()
        AddHandlers(Me)
        SetupHelpPanel()

        Dim Assem As Assembly = System.Reflection.Assembly.GetExecutingAssembly()
       
        Dim ver As String = Nothing
        ' Version preference: the file's ProductVersion first, then its FileVersion, then the
        ' assembly version; for example, ProductVersion "2.1.0" turns a title "Editor" into
        ' "Editor - 2.1.0".
        If Not IsNothing(Assem.Location) Then
            If Not IsNothing(System.Diagnostics.FileVersionInfo.GetVersionInfo(Assem.Location).ProductVersion) Then
                ver = System.Diagnostics.FileVersionInfo.GetVersionInfo(Assem.Location).ProductVersion
            ElseIf Not IsNothing(System.Diagnostics.FileVersionInfo.GetVersionInfo(Assem.Location).FileVersion) Then
                ver = System.Diagnostics.FileVersionInfo.GetVersionInfo(Assem.Location).FileVersion
            End If
        End If

        ' Reached when the assembly has no location or both file version fields are missing.
        If (ver Is Nothing) Then
            ver = Assem.GetName().Version.ToString()
        End If

        Me.Text &= " - " + ver

        ' Places the 50x50 icon 60 px left of PanelControl1's right edge and 5 px from the top;
        ' with a width of 500 it lands at x 440, leaving a 10 px right margin.
        IconPictureBox.Bounds = New Rectangle(Me.PanelControl1.Width - 60, 5, 50, 50)

    End Sub

    ''' <summary>
    ''' Trial or unregistered: a free task shows the Community caption with the explain link hidden,
    ''' and any other task shows a developer-mode Pro or Standard caption with the explain link
    ''' shown. Registered: Pro gets a developer-mode suffix when the license edition name contains
    ''' "Standard"; every other task, free ones included, shows the Standard caption; the edition
    ''' URL is cleared and the upgrade link hidden.
    ''' </summary>
    Private Sub SetupHelpPanel()
        Me.HelpPanel.ShowExplainLink(False)
        If Licensing.IsTrialOrNotRegistered Then
            If Me.IsFreeTask Then
                Me.HelpPanel.EditionLink.Text = "Community Edition Task"
            Else
                If (Me.IsProTask) Then
                    Me.HelpPanel.EditionLink.Text = "Professional Edition Task (Developer Mode – BIDS Only)"
                Else
                    Me.HelpPanel.EditionLink.Text = "Standard Edition Task (Developer Mode – BIDS Only)"
                End If
                Me.HelpPanel.ShowExplainLink(True)
            End If
        Else
            If (Me.IsProTask) Then
                Me.HelpPanel.EditionLink.Text = "Professional Edition Task"
                If (Licensing.GetEditionName().Contains("Standard")) Then
                    Me.HelpPanel.EditionLink.Text &= " (Developer Mode – BIDS Only)"
                End If
            Else
                Me.HelpPanel.EditionLink.Text = "Standard Edition Task"
            End If
            Me.HelpPanel.EditionLinkUrl = ""
            Me.HelpPanel.UpgradeLink.Visible = False
        End If

        If Me.HelpLinkURL.Length > 0 Then
            Me.HelpPanel.HelpLinkURL = HelpLinkBase + Me.HelpLinkURL & "&ver=" & My.Application.Info.Version.ToString()
        End If
    End Sub

    Protected Overridable Property HelpLinkURL As String
        Set(value As String)
            mHelpLinkUrl = value
        End Set
        Get
            Return mHelpLinkUrl
        End Get
    End Property

    ''' <summary>
    ''' If both this and IsProTask are True, the trial branch treats the task as free, while the
    ''' registered branch treats it as Pro.
    ''' </summary>
    Protected Overridable Property IsFreeTask() As Boolean
        Set(value As Boolean)
            mIsFreeTask = value
        End Set
        Get
            Return mIsFreeTask
        End Get
    End Property

    Protected Overridable Property IsProTask() As Boolean
        Set(value As Boolean)
            mIsProTask = value
        End Set
        Get
            Return mIsProTask
        End Get
    End Property

    ''' <summary>
    ''' Shared pass-through so code without a form instance can fill a LookUpEdit from an enum.
    ''' </summary>
    Public Shared Sub LoadComboBoxWithEnum(comboBox As DevExpress.XtraEditors.LookUpEdit, ByVal enumType As Type, ByVal dropDownCaption As String)
        CommonMethods.LoadComboBoxWithEnum(comboBox, enumType, dropDownCaption)
    End Sub
    ''' <summary>
    ''' Created on first access and then reused; ShowLoading and HideLoading cast it back to
    ''' LoadingForm to set its label.
    ''' </summary>
    Public Shared ReadOnly Property LoadingWindow() As Form
        Get
            If FormLoading Is Nothing Then
                FormLoading = New LoadingForm()
            End If
            Return FormLoading
        End Get

    End Property
         
    ''' <summary>
    ''' With an empty assembly text the window always shows. Otherwise it shows only when no loaded
    ''' assembly's FullName contains that text (a case-sensitive substring match), so it appears
    ''' only before that assembly loads. All exceptions are swallowed.
    ''' </summary>
    Public Shared Sub ShowLoading(sAssemblyToVerify As String, Optional labelText As String = "")

        Try

            Dim loaded As Boolean = False
            Dim ShowLoad As Boolean
            If [String].IsNullOrEmpty(sAssemblyToVerify) Then
                ShowLoad = True
            Else
                For Each assem As Assembly In AppDomain.CurrentDomain.GetAssemblies()
                    If assem.FullName.IndexOf(sAssemblyToVerify) >= 0 Then
                        loaded = True
                        Exit For
                    End If
                Next

            End If

            ' An empty assembly text leaves loaded False, so this condition already holds in that
            ' case through Not loaded.
            If (Not loaded) OrElse _
               (ShowLoad) Then
                ' An empty labelText keeps whatever label is current; HideLoading restores the
                ' default text for the next call.
                If (labelText.Length > 0) Then
                    CType(LoadingWindow, LoadingForm).SetLabelText(labelText)
                End If
                LoadingWindow.Show()
                ' DoEvents lets the window paint before the caller goes on with blocking work on
                ' the UI thread.
                System.Windows.Forms.Application.DoEvents()
            End If

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Hides rather than closes, so the shared instance stays usable, and resets the label so a
    ''' later ShowLoading without text shows the default.
    ''' </summary>
    Public Shared Sub HideLoading()
        Try
            CType(LoadingWindow, LoadingForm).SetLabelText("Loading Task Factory...")
            LoadingWindow.Hide()
            System.Windows.Forms.Application.DoEvents()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Instance overload for grid repository lookup editors; textToReplace and the fixed True and
    ''' Nothing arguments are interpreted by CommonMethods.
    ''' </summary>
    Protected Sub LoadComboBoxWithEnum(ByVal comboBox As DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit, ByVal enumType As Type, ByVal dropDownCaption As String, Optional textToReplace As String = "")
        CommonMethods.LoadComboBoxWithEnum(comboBox, enumType, dropDownCaption, textToReplace, True, Nothing)
    End Sub
#End Region


#Region " Events/Methods "
    ''' <summary>
    ''' Recurses through nested containers but hooks only controls that exist at call time; controls
    ''' added later, and the form itself, get no handlers.
    ''' </summary>
    Friend Sub AddHandlers(ctrl As Control)
        For Each component As Control In ctrl.Controls
            AddHandler component.MouseEnter, AddressOf comp_MouseEnter
            ' GotFocus uses the same handler, so moving with the keyboard updates the help text
            ' just as hovering does.
            AddHandler component.GotFocus, AddressOf comp_MouseEnter
            If component.HasChildren Then AddHandlers(component)
        Next
    End Sub

    Friend Sub comp_MouseEnter(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' A control with a Nothing or empty Tag leaves the help panel showing the last text;
            ' any exception, such as a sender that is not a Control, is ignored.
            If Not (CType(sender, Control).Tag Is Nothing OrElse CType(sender, Control).Tag.ToString().Length = 0) Then
                UpdateExplainText(CType(sender, Control).Tag.ToString())
            End If
        Catch
        End Try
    End Sub

    Friend Sub UpdateExplainText(text As String)
        Me.HelpPanel.Text = text
    End Sub

    ''' <summary>
    ''' Loads the designer controls assembly by reflection, creates its PropertyExpressionsEditor,
    ''' calls the non-public Initialize, then shows the editor as a dialog owned by this form. A
    ''' missing assembly, type or method surfaces as an exception and is reported in a message box.
    ''' </summary>
    Protected Sub ShowExpressionsWindow(ByVal taskHost As TaskHost)
        Try
            ' Only the name, culture and token here take effect, because the next statement
            ' replaces the version.
            Dim wrapperAssemblyName As New AssemblyName("Microsoft.DataTransformationServices.Controls, Version=9.0.242.0, Culture=neutral, PublicKeyToken=89845dcd8080cc91")
            ' Match the editor assembly to the version of the loaded runtime.
            wrapperAssemblyName.Version = GetType(TaskHost).Assembly.GetName().Version
            Dim editorAssembly As Assembly = Assembly.Load(wrapperAssemblyName)
            Dim editor As Object = editorAssembly.CreateInstance("Microsoft.DataTransformationServices.Controls.PropertyExpressionsEditor")

            Dim editorType As Type = editor.[GetType]()

            Dim initMethod As MethodInfo = editorType.GetMethod("Initialize", BindingFlags.Instance Or BindingFlags.NonPublic)
            ' The argument order must match Initialize's parameter list exactly: the task host,
            ' its variables, then its variable dispenser.
            initMethod.Invoke(editor, New Object() {taskHost, taskHost.Variables, taskHost.VariableDispenser})

            ' Picks the ShowDialog overload that takes an owner window, so the editor is modal to
            ' this form; its result is not read.
            Dim showMethod As MethodInfo = editorType.GetMethod("ShowDialog", New Type() {GetType(IWin32Window)})
            showMethod.Invoke(editor, New Object() {Me})

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error opening expressions window", Me, False)
        End Try
        Return
    End Sub

    Private Sub bannerLink_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs)
        Try
            ' Opens the product page in the default handler with the assembly version appended;
            ' any failure is ignored.
            Process.Start("http://www.vendor.example/pages/?id=taskfactory&ver=" & My.Application.Info.Version.ToString())
        Catch
        End Try
    End Sub

#End Region

#Region "Common Methods"

#Region "Shared Methods"

    ''' <summary>
    ''' Get the typecode representing only the String type
    ''' </summary>
    ''' <returns></returns>
    Protected Function GetStringTypeCodes() As List(Of TypeCode)
        Return New List(Of TypeCode) From {TypeCode.String}
    End Function

    ''' <summary>
    ''' Get the typecodes representing the various integer types
    ''' </summary>
    ''' <returns></returns>
    Protected Function GetIntTypeCodes() As List(Of TypeCode)
        ' Only Int32 and Int64; variables of other integer types, such as Int16 or Byte, are
        ' filtered out when this list is used.
        Return New List(Of TypeCode) From {TypeCode.Int32, TypeCode.Int64}
    End Function

#Region "Variables"
    ''' <summary>
    ''' Load the package variables into the indicatee combobox, taking the supplied valid types into account
    ''' </summary>
    ''' <param name="variables"></param>
    ''' <param name="targetComboBox"></param>
    ''' <param name="typeCodes"></param>
    ''' <param name="defaultValue"></param>
    ''' <remarks></remarks>
    Protected Sub LoadVariablesIntoComboBox(ByVal variables As Variables, ByVal targetComboBox As DevExpress.XtraEditors.ComboBoxEdit, ByVal typeCodes As List(Of TypeCode), Optional ByVal defaultValue As String = "")
        ' Resulting order: index 0 the select placeholder, index 1 the create entry, then matching
        ' non-system variables by plain Name in enumeration order. A non-empty default is selected
        ' by its text, and otherwise index 0 is selected.
        targetComboBox.Properties.Items.Clear()

        Dim selectIndex = targetComboBox.Properties.Items.Add(SelectNewVariable)
        Dim createIndex = targetComboBox.Properties.Items.Add(CreateNewVariable)

        Dim varEnum As VariableEnumerator = variables.GetEnumerator()

        While (varEnum.MoveNext())
            ' DataType is a TypeCode, so passing GetIntTypeCodes admits user variables typed Int32
            ' or Int64 and skips every system variable.
            If (typeCodes.Contains(varEnum.Current.DataType) AndAlso Not varEnum.Current.SystemVariable) Then
                targetComboBox.Properties.Items.Add(varEnum.Current.Name)
            End If
        End While

        If defaultValue IsNot Nothing Then
            If defaultValue.Length > 0 Then
                targetComboBox.SelectedItem = defaultValue
                Return
            End If
        End If
        targetComboBox.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Load the package variables into the indicatee combobox, taking the supplied valid types into account
    ''' </summary>
    ''' <param name="variables"></param>
    ''' <param name="targetComboBox"></param>
    ''' <param name="typeCodes"></param>
    ''' <param name="defaultValue"></param>
    ''' <remarks></remarks>
    Protected Sub LoadVariablesIntoComboBox(ByVal variables As Variables, ByVal targetComboBox As ComboBox, ByVal typeCodes As List(Of TypeCode), Optional ByVal defaultValue As String = "")
        targetComboBox.Items.Clear()

        Dim selectIndex = targetComboBox.Items.Add(SelectNewVariable)
        Dim createIndex = targetComboBox.Items.Add(CreateNewVariable)

        Dim varEnum As VariableEnumerator = variables.GetEnumerator()

        While (varEnum.MoveNext())
            If (typeCodes.Contains(varEnum.Current.DataType) AndAlso Not varEnum.Current.SystemVariable) Then
                ' Unlike the DevExpress overload, entries are namespace-qualified, for example
                ' "User::Counter", so defaultValue must use the same form.
                targetComboBox.Items.Add(String.Format("{0}::{1}", varEnum.Current.Namespace, varEnum.Current.Name))
            End If
        End While

        If defaultValue IsNot Nothing Then
            If defaultValue.Length > 0 Then
                ' FindStringExact ignores case and returns -1 when nothing matches, which leaves
                ' the box with no selection.
                targetComboBox.SelectedIndex = targetComboBox.FindStringExact(defaultValue)
                Return
            End If
        End If
        targetComboBox.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Load the package variables into the indicatee combobox, taking into account the supplied valid types 
    ''' </summary>
    ''' <param name="comboBox">The ComboBox to initialize</param>
    ''' <param name="defaultValue">The variable name to be loaded by default</param>
    ''' <param name="variables">The list of variables to pick from</param>
    ''' <param name="type">The Type to filter non-matching variables on</param>
    ''' <remarks></remarks>
    Protected Sub LoadVariablesIntoComboBox(ByVal comboBox As DevExpress.XtraEditors.ComboBoxEdit, ByVal defaultValue As String, ByVal variables As Microsoft.SqlServer.Dts.Runtime.Variables, ByVal type As System.TypeCode)
        CommonMethods.LoadVariablesIntoComboBox(comboBox, defaultValue, variables, type)
    End Sub

    ''' <summary>
    ''' Load the package variables into the indicatee combobox, taking into account the supplied valid types 
    ''' </summary>
    ''' <param name="comboBox">The ComboBox to initialize</param>
    ''' <param name="defaultValue">The variable name to be loaded by default</param>
    ''' <param name="variables">The list of variables to pick from</param>
    ''' <param name="type">The Type to filter non-matching variables on</param>
    ''' <remarks></remarks>
    Protected Sub LoadVariablesIntoComboBox(ByVal comboBox As DevExpress.XtraEditors.ComboBoxEdit, ByVal defaultValue As String, ByVal variables As Microsoft.SqlServer.Dts.Runtime.Variables, ByVal type As System.TypeCode, loadSysVars As Boolean)
        CommonMethods.LoadVariablesIntoComboBox(comboBox, defaultValue, variables, type, loadSysVars)
    End Sub

    ''' <summary>
    ''' Load the string-valued variables into the indicatee combobox, taking into account the supplied valid types 
    ''' </summary>
    ''' <param name="comboBox">The ComboBox to initialize</param>
    ''' <param name="defaultValue">The variable name to be loaded by default</param>
    ''' <param name="variables">The list of variables to pick from</param>
    ''' <remarks></remarks>
    Protected Sub LoadStringVariablesIntoComboBox(ByVal comboBox As DevExpress.XtraEditors.ComboBoxEdit, ByVal defaultValue As String, ByVal variables As Microsoft.SqlServer.Dts.Runtime.Variables)
        ' Same as the overload above called with TypeCode.String.
        CommonMethods.LoadVariablesIntoComboBox(comboBox, defaultValue, variables, TypeCode.String)
    End Sub

#End Region

#Region "Connection Managers"
    ''' <summary>
    ''' Without bAppendList the list is rebuilt with the placeholder, then newConnectionText if
    ''' given, then managers whose CreationName contains connectionManagerType (case-sensitive).
    ''' With bAppendList, matches are added after the existing items, so calls for different types
    ''' can share one list.
    ''' </summary>
    Protected Sub LoadConnectionManagers(connectionManagerType As String, localConnectionManagerComboBox As DevExpress.XtraEditors.ComboBoxEdit, connections As Microsoft.SqlServer.Dts.Runtime.Connections, selectedConnectionManagerId As String, Optional newConnectionText As String = "", Optional bAppendList As Boolean = False)
        If bAppendList = False Then
            localConnectionManagerComboBox.Properties.Items.Clear()
            Dim selectIndex = localConnectionManagerComboBox.Properties.Items.Add(SelectConnectionManager)

            ' newConnectionText must not be Nothing, because Length is read; an empty value adds
            ' no create entry.
            If newConnectionText.Length > 0 Then
                Dim createIndex = localConnectionManagerComboBox.Properties.Items.Add(newConnectionText)
            End If

        End If

        ' Remains 0 when no manager's ID equals selectedConnectionManagerId, which after a rebuild
        ' selects the placeholder.
        Dim selectedIndex As Integer = 0

        Dim connEnum As Microsoft.SqlServer.Dts.Runtime.ConnectionEnumerator = connections.GetEnumerator()

        While (connEnum.MoveNext())
            ' A Nothing CreationName is skipped so Contains is not called on it.
            If connEnum.Current.CreationName IsNot Nothing Then
                If connEnum.Current.CreationName.Contains(connectionManagerType) Then
                    Dim idx = localConnectionManagerComboBox.Properties.Items.Add(connEnum.Current.Name)
                    ' Selection is by ID, so renaming a manager does not lose it; with items
                    ' [select, new, A, B] and B matching, selectedIndex becomes 3.
                    If connEnum.Current.ID = selectedConnectionManagerId Then
                        selectedIndex = idx
                    End If
                End If
            End If
        End While

        If Not bAppendList Then
            localConnectionManagerComboBox.SelectedIndex = selectedIndex
        Else
            ' When appending, an earlier real choice is kept; selection changes only if nothing
            ' past index 0 is selected and this batch found the match.
            If localConnectionManagerComboBox.SelectedIndex <= 0 AndAlso selectedIndex > 0 Then
                localConnectionManagerComboBox.SelectedIndex = selectedIndex
            End If
        End If

    End Sub

    ''' <summary>
    ''' Never returns Nothing: an unknown runtime connection name makes the indexer throw, and that
    ''' case and an empty ID both give String.Empty.
    ''' </summary>
    Protected Function GetConnectionManagerID(connectionName As String, metaData As IDTSComponentMetaData100) As String
        Dim retName As String
        Try
            retName = metaData.RuntimeConnectionCollection(connectionName).ConnectionManagerID
            If (Not String.IsNullOrEmpty(retName)) Then
                Return metaData.RuntimeConnectionCollection(connectionName).ConnectionManagerID
            Else
                Return String.Empty
            End If
        Catch
            Return String.Empty
        End Try

    End Function


    ''' <summary>
    ''' Builds the lookup's data source: "Add New Output" with lineage -1, "Ignore Output" with -2,
    ''' then one "Replace 'Name'" row per virtual input column with its real lineage ID. The value
    ''' member is ColumnName, so choosing a fixed row yields its label text as the value.
    ''' </summary>
    Protected Sub LoadInputColumnList(ByVal input As IDTSVirtualInput100, ByVal RepositoryItemLookupInputColumns As Repository.RepositoryItemLookUpEdit)
        Dim inputColumns As DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit = RepositoryItemLookupInputColumns

        '# LookUpEdit Columns and fields #
        inputColumns.ShowHeader = False
        inputColumns.ShowFooter = False


        inputColumns.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("ColumnName"))
        inputColumns.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("DisplayText"))
        inputColumns.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("LineageID"))

        'hide the columnName column to only show the DisplayText column
        inputColumns.Columns(0).Visible = False
        inputColumns.Columns(2).Visible = False
        inputColumns.Columns(1).Caption = "Select Column"

        Dim lookupTb As DataTable = New DataTable()
        lookupTb.Columns.Add("ColumnName", GetType(String))

        lookupTb.Columns.Add("DisplayText", GetType(String))

        lookupTb.Columns.Add("LineageID", GetType(Integer))

        Dim row As DataRow = lookupTb.Rows.Add("Add New Output", "Add New Output", -1)
        lookupTb.Rows.Add("Ignore Output", "Ignore Output", -2)

        For Each inputColumn As IDTSVirtualInputColumn100 In input.VirtualInputColumnCollection
            Dim dataRows = lookupTb.Rows.Add(inputColumn.Name, "Replace '" + inputColumn.Name + "'", inputColumn.LineageID)
        Next

        ' Binding to DefaultView lets the editor read the rows through the table's view;
        ' ValueMember and DisplayMember must name columns created above.
        inputColumns.DataSource = lookupTb.DefaultView
        inputColumns.ValueMember = "ColumnName"
        inputColumns.DisplayMember = "DisplayText"
        inputColumns.Columns("ColumnName").Visible = False

    End Sub

    ''' <summary>
    ''' Fixed entries come first: the select placeholder, the create-FILE entry and, optionally, the
    ''' create-FLATFILE entry; then every manager whose CreationName contains "FILE", which by
    ''' substring also matches flat file managers.
    ''' </summary>
    Protected Sub LoadFileConnectionManagers(localConnectionManagerComboBox As DevExpress.XtraEditors.ComboBoxEdit, connections As Microsoft.SqlServer.Dts.Runtime.Connections, selectedConnectionManager As String, Optional createFlatFileConnections As Boolean = True)
        localConnectionManagerComboBox.Properties.Items.Clear()
        Dim selectIndex = localConnectionManagerComboBox.Properties.Items.Add(SelectConnectionManager)
        Dim selectIndexNew = localConnectionManagerComboBox.Properties.Items.Add(CreateLocalFileConnectionManager)

        If createFlatFileConnections Then
            'Create inline flat file connections
            localConnectionManagerComboBox.Properties.Items.Add(CreateLocalFlatfileConnectionManager)
        End If

        Dim connEnum As Microsoft.SqlServer.Dts.Runtime.ConnectionEnumerator = connections.GetEnumerator()

        While (connEnum.MoveNext())
            If connEnum.Current.CreationName IsNot Nothing Then
                If connEnum.Current.CreationName.Contains("FILE") Then
                    Dim idx = localConnectionManagerComboBox.Properties.Items.Add(connEnum.Current.Name)
                End If
            End If
        End While

        ' Unlike LoadConnectionManagers this selects by name, not ID; selectedConnectionManager
        ' must not be Nothing because Length is read.
        If (selectedConnectionManager.Length > 0) Then
            localConnectionManagerComboBox.SelectedItem = selectedConnectionManager
            Return
        End If
        localConnectionManagerComboBox.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Reads the manager's "FileUsageType" property and parses its string form case-insensitively
    ''' into the enum; Enum.Parse accepts both member names and numeric text. An unknown managerName
    ''' makes the indexer throw.
    ''' </summary>
    Protected Function GetUsageType(managerName As String, mConnections As Connections) As Microsoft.SqlServer.Dts.Runtime.DTSFileConnectionUsageType
        Dim connMan As ConnectionManager = mConnections(managerName)
        Dim connectionUsageStr = connMan.Properties("FileUsageType").GetValue(connMan)
        Return DirectCast([Enum].Parse(GetType(Microsoft.SqlServer.Dts.Runtime.DTSFileConnectionUsageType), connectionUsageStr.ToString, True), Microsoft.SqlServer.Dts.Runtime.DTSFileConnectionUsageType)
    End Function

    ''' <summary>
    ''' Maps five type codes to their types; any other code, such as Double or Int16, yields Object.
    ''' </summary>
    Protected Function ConvertTypeCodeToType(selectedTypeCode As System.TypeCode) As System.Type
        Select Case selectedTypeCode
            Case TypeCode.String
                Return GetType(String)
            Case TypeCode.Boolean
                Return GetType(Boolean)
            Case TypeCode.Int32
                Return GetType(Int32)
            Case TypeCode.Int64
                Return GetType(Int64)
            Case TypeCode.DateTime
                Return GetType(DateTime)
            Case Else
                Return GetType(Object)
        End Select
    End Function

    ''' <summary>
    ''' Linear search that returns the first manager whose Name equals the given name, or Nothing,
    ''' which callers must check for.
    ''' </summary>
    Protected Function GetConnectionManagerByName(connectionManagerName As String, connections As Connections) As ConnectionManager
        Dim connEnum As Microsoft.SqlServer.Dts.Runtime.ConnectionEnumerator = connections.GetEnumerator()

        While (connEnum.MoveNext())
            If connEnum.Current.Name = connectionManagerName Then
                Return connEnum.Current
            End If
        End While
        Return Nothing
    End Function

    Protected Sub SaveConnectionManager(manager As ConnectionManager, nameOfRuntimeConnection As String, metaData As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSComponentMetaData100)
        SharedMethods.SaveConnectionManager(manager, nameOfRuntimeConnection, metaData)
    End Sub

    ''' <summary>
    ''' Overridable so a subclass can change how a runtime connection is resolved to its manager.
    ''' </summary>
    Protected Overridable Function GetConnectionManagerFromRuntimeConnection(runtimeConnectionName As String, metaData As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSComponentMetaData100) As ConnectionManager
        Return SharedMethods.GetConnectionManagerFromRuntimeConnection(runtimeConnectionName, metaData)
    End Function

#End Region

#End Region

#Region "TextEdit"
    ''' <summary>
    ''' Configure the AutoComplete settings for a passed-in TextEdit component
    ''' </summary>
    ''' <param name="txtEdit">The TextEdit to be configured.</param>
    ''' <param name="iAutoCompleteSource">The AutoCompleteSource to be assigned</param>
    ''' <param name="iAutoCompleteMode">The AutoCompleteMode to be assigned</param>
    ''' <remarks></remarks>
    Protected Sub SetAutoCompleteMode(txtEdit As DevExpress.XtraEditors.TextEdit, iAutoCompleteSource As System.Windows.Forms.AutoCompleteSource, iAutoCompleteMode As System.Windows.Forms.AutoCompleteMode)
        ' Assumes the TextEdit's first child control is its inner TextBoxMaskBox; autocomplete is
        ' set on that inner box, and DirectCast throws if the child is of another type.
        Dim tb = DirectCast(txtEdit.Controls(0), DevExpress.XtraEditors.TextBoxMaskBox)
        tb.AutoCompleteMode = iAutoCompleteMode
        tb.AutoCompleteSource = iAutoCompleteSource
    End Sub
#End Region

#Region "Load tables from connection manager"

    ''' <summary>
    ''' Load tables from the specified connection manager
    ''' </summary>
    ''' <param name="connection">The connection manager to load the tables from</param>
    Protected Function LoadTablesFromDbConnection(connection As System.Data.Common.DbConnection) As DataRow()
        ' On failure it shows the error and returns Nothing, which LoadTablesIntoCombobox accepts
        ' and treats as no rows.
        Try
            Return CommonMethods.GetTablesFromDatabase(connection)
        Catch ex As Exception
            Dim result = MessageHandler.ShowMessage("Could not load tables. Error was " + ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Appends "schema.table" entries, such as "dbo.Orders", without clearing existing items; each
    ''' row must have table_schema and table_name columns, and errors are shown in a message box.
    ''' </summary>
    Protected Sub LoadTablesIntoCombobox(rows As DataRow(), combobox As ComboBoxEdit)
        Try
            If Not rows Is Nothing Then
                If rows.Length > 0 Then
                    For i As Integer = 0 To rows.Length - 1
                        Dim tRow As DataRow = rows(i)
                        combobox.Properties.Items.Add(String.Format("{0}.{1}", tRow("table_schema"), tRow("table_name")))
                    Next
                End If
            End If
        Catch ex As Exception
            Dim result = MessageHandler.ShowMessage(String.Format("Error occurred in LoadTablesFromConnectionManager: {0}", ex.ToString()), "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        End Try
    End Sub

#End Region

#Region "DB Connection Managers"

    ''' <summary>
    ''' Existing-manager picks and the placeholder need no action. The two create entries run the
    ''' designer's connection service with creation type "ADO.NET:SQL" or "OLEDB", then rebuild the
    ''' list. These item texts must match those in LoadDBConnectionManagersIntoCombobox exactly, and
    ''' a Nothing SelectedItem throws and is reported.
    ''' </summary>
    Protected Sub HandleDBConnectionManagerSelection(connectionManagerCombobox As ComboBoxEdit, serviceProvder As System.IServiceProvider, connections As Connections)
        Try
            If connectionManagerCombobox.SelectedItem.ToString() = SelectConnectionManager Then
                Return
            End If
            If connectionManagerCombobox.SelectedItem.ToString() = "<Create New ADO.net Connection>" OrElse _
                    connectionManagerCombobox.SelectedItem.ToString() = "<Create New OLEDB Connection>" Then
                Dim connectionType As String = String.Empty

                Dim svc As Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService = TryCast(serviceProvder.GetService(GetType(Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService)), Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService)
                ' When the connection service is not available, nothing happens and the create
                ' entry stays selected.
                If (svc IsNot Nothing) Then
                    Dim list As ArrayList = Nothing

                    If connectionManagerCombobox.SelectedItem.ToString() = "<Create New ADO.net Connection>" Then
                        list = svc.CreateConnection("ADO.NET:SQL")
                    Else
                        list = svc.CreateConnection("OLEDB")
                    End If

                    If list IsNot Nothing AndAlso list.Count > 0 Then
                        Dim connMan As Microsoft.SqlServer.Dts.Runtime.ConnectionManager = TryCast(list(0), Microsoft.SqlServer.Dts.Runtime.ConnectionManager)
                        If connMan IsNot Nothing Then
                            ' The rebuilt list now includes the new manager and selects it by ID;
                            ' rebuilding changes SelectedIndex, so the caller's selection-changed
                            ' handler can run again.
                            LoadDBConnectionManagersIntoCombobox(connectionManagerCombobox, connections, connMan.ID)
                        Else
                            LoadDBConnectionManagersIntoCombobox(connectionManagerCombobox, connections, String.Empty)
                        End If

                    Else
                        'User canceled, pick the first option
                        connectionManagerCombobox.SelectedIndex = 0
                    End If
                End If
            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
        End Try
    End Sub
     
    ''' <summary>
    ''' Items: 0 the placeholder, 1 the create-ADO.net entry, 2 the create-OLEDB entry, then
    ''' managers whose CreationName contains ADO.NET:SQL, ADO.NET:System.Data.SqlClient or OLEDB;
    ''' the first real manager is at index 3, and with no matching ID index 0 is selected.
    ''' </summary>
    Protected Sub LoadDBConnectionManagersIntoCombobox(ByVal comboBox As ComboBoxEdit, ByVal connections As Connections, Optional ByVal selectedConnectionManagerId As String = "")
        Dim selectedIndex As Integer = 0
        comboBox.Properties.Items.Clear()
        comboBox.Properties.Items.Add(SelectConnectionManager)

        comboBox.Properties.Items.Add("<Create New ADO.net Connection>")
        comboBox.Properties.Items.Add("<Create New OLEDB Connection>")

        If connections IsNot Nothing Then
            Dim connEnum = connections.GetEnumerator()
            While connEnum.MoveNext()
                If connEnum.Current.CreationName.Contains("ADO.NET:SQL") OrElse connEnum.Current.CreationName.Contains("ADO.NET:System.Data.SqlClient") OrElse connEnum.Current.CreationName.Contains("OLEDB") Then
                    Dim idx As Integer = comboBox.Properties.Items.Add(connEnum.Current.Name)
                    If connEnum.Current.ID = selectedConnectionManagerId Then
                        selectedIndex = idx
                    End If
                End If
            End While
        End If
        comboBox.SelectedIndex = selectedIndex
    End Sub


#End Region

#Region "ColumnMappings grid"

    ''' <summary>
    ''' Column positions in the column mappings grid: KeyColumn 0, InputColumn 1, DestinationColumn
    ''' 2. The values are implicit, so reordering the members changes the numbers callers rely on.
    ''' </summary>
    Protected Enum ColumnMappingsListViewColumnsEnum
        KeyColumn = 0
        InputColumn
        DestinationColumn
    End Enum

#End Region

#End Region
End Class
