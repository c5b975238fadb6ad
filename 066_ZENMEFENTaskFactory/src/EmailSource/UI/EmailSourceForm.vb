' Provides the design-time editor for an Integration Services email source component. The editor
' reads the saved connection, attachment folder, messages variable and per-column settings from
' the component metadata into the controls and the column grid. The user edits filters through a
' popup on the grid, and each filter change rebuilds a pseudo-SQL preview of all active filters.
' Save checks the inputs, then writes everything back through the design-time wrapper and the
' output column metadata. The constructor must run first, because it stores the connections,
' variables, metadata and service provider that every later handler uses.
Imports System.Collections.Generic
Imports System.Text.RegularExpressions
Imports System.Windows.Forms

Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.Data
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views

Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Runtime.Design
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper

Namespace EmailSource.UI
Public Class EmailSourceForm

#Region " Variable Declarations "
  ''' <summary>
  ''' Connections, variables, metadata and service provider are handed in by the designer through
  ''' the constructor and kept for the form's lifetime.
  ''' </summary>
  Private mConnections As Connections = Nothing
  Private mVariables As Variables = Nothing
  Private mMetaData As IDTSComponentMetaData100 = Nothing
  ''' <summary>
  ''' Filled by Instantiate in the constructor and used by Save to set component-level properties.
  ''' </summary>
  Private mDesignTimeComponent As CManagedComponentWrapper = Nothing
  Private mDestinationMetaDataTable As DataTable = Nothing
  Private mServiceProvider As IServiceProvider
  'Constants for loading information
  Private Const BASE_SQL_STRING As String = "<b>SELECT</b> * <b>FROM</b> Source"

#End Region

#Region " Constructor "

  ''' <summary>
  ''' Constructor, feed the windows form properties and controls.
  ''' </summary>
  ''' <param name="connections">Connection manager collection.</param>
  ''' <param name="variables">Variable collection.</param>
  ''' <param name="metaData">Metadata collection.</param>
  Public Sub New(ByVal connections As Connections, ByVal variables As Variables, ByVal metaData As IDTSComponentMetaData100, ByVal serviceProvider As IServiceProvider)
    ' The loading indicator covers skin setup and InitializeComponent; skin errors are swallowed
    ' so the form still builds.
    BaseForm.ShowLoading("DevExpress.XtraGrid", "")
    Try
      DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Black"
      DevExpress.Skins.SkinManager.EnableFormSkins()
      DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()
    Catch ex As Exception
    End Try

    InitializeComponent()

    Try
      mConnections = connections
      mVariables = variables
      mMetaData = metaData
      mServiceProvider = serviceProvider

      ' If storing or instantiating fails, the error is shown and the wrapper stays Nothing, so a
      ' later Save fails inside its own handler.
      mDesignTimeComponent = mMetaData.Instantiate()
    Catch ex As Exception
      MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
    End Try

    ' Runs even when instantiation failed, because that exception was already caught above.
    BaseForm.HideLoading()

  End Sub

#End Region

  ''' <summary>
  ''' Returns a fixed help key; assignments are ignored.
  ''' </summary>
  Protected Overrides Property HelpLinkURL As String
    Get
      Return "taskfactory-help-emailsource"
    End Get
    Set(value As String)

    End Set
  End Property

#Region " Saving and Validation "
  ''' <summary>
  ''' Returns an empty string when the popup input is acceptable, otherwise the message to show. A
  ''' filter type plus non-blank text passes, and Exists or Does Not Exist passes with blank text.
  ''' For example, Contains with "  " trims to length 0 and returns "Enter filter criteria".
  ''' </summary>
  Private Function ValidateFilter() As String
    If (FilterComboBox.SelectedItem Is Nothing) OrElse (FilterComboBox.SelectedItem.ToString = String.Empty) OrElse FilterEditTextbox.Text.Trim.Length = 0 Then
      If FilterComboBox.SelectedItem IsNot Nothing Then
        If FilterComboBox.SelectedItem.ToString <> String.Empty Then
          If FilterComboBox.SelectedItem.ToString = "Exists" OrElse FilterComboBox.SelectedItem.ToString = "Does Not Exist" Then
            Return String.Empty
          End If
        End If
      End If
      Return "Enter filter criteria"
    Else
      Return String.Empty
    End If

  End Function

  Private Sub FilterOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FilterOK.Click


    Dim result As DialogResult
    Try

      Dim validate = ValidateFilter()
      If validate.Length > 0 Then
        result = MessageHandler.ShowMessage(validate, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        Exit Sub
      Else
        If FilterEditTextbox.Text.Contains("@@") Then
          ' Takes the first @@ token followed by whitespace or end of text, so "@@MyVar abc"
          ' yields "MyVar". Text with @@ but no matching name makes Captures(0) throw, and the
          ' outer handler reports it.
          Dim variableRegex As Regex = New Regex("@@([a-zA-Z0-9_]+)(\s|$)")
          Dim variableName As String = variableRegex.Match(FilterEditTextbox.Text).Groups(1).Captures(0).Value
          Try
            ' The lookup is only an existence test: Item throws for an unknown name, which turns
            ' into the case-sensitivity message.
            Dim item As Variable = mVariables.Item(variableName)
          Catch ex As Exception
            MessageHandler.ShowMessage(String.Format("Variable '{0}' does not exist. Variables are case sensitive", variableName), "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            Exit Sub
          End Try

        End If
      End If

      'Check set the filter
      For Each rowIndex As Integer In GridView1.GetSelectedRows
        Dim selectedColumn As OutputColumn = CType(GridView1.GetRow(rowIndex), OutputColumn)
        Try
          ' Each row gets its own filter object, so later edits to one column do not alter
          ' another.
          Dim filter As New EmailColumnFilter()
          filter.FilterText = FilterEditTextbox.Text
          filter.FilterType = FilterComboBox.SelectedItem.ToString()

          selectedColumn.Filter = filter
        Catch argEx As ArgumentException
          ' An ArgumentException stops the loop, and rows handled before it keep their new filter.
          result = MessageHandler.ShowMessage(argEx.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
          Exit Sub
        End Try
      Next

      ' Resets the popup, closes it and refreshes the grid so RowStyle recolours the rows, then
      ' rebuilds the preview.
      FilterComboBox.SelectedIndex = 0
      FilterEditTextbox.Text = String.Empty
      PopupContainerControl1.OwnerEdit.ClosePopup()
      GridView1.RefreshData()
      FilterComboBox.Text = String.Empty
      RefreshSQLLabel()
    Catch ex As Exception
      MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
    End Try

  End Sub

  ''' <summary>
  ''' Fills the popup from the selected rows. With several rows selected, the last one that has a
  ''' filter decides the shown values and the offered filter types. Clear is visible only if some
  ''' selected row has a filter.
  ''' </summary>
  Private Sub RepositoryItemPopupContainerEdit2_Popup(ByVal sender As Object, ByVal e As EventArgs) Handles RepositoryItemPopupContainerEdit2.Popup
    ClearFilterButton.Visible = False
    For Each rowIndex As Integer In GridView1.GetSelectedRows
      Dim selectedColumn As OutputColumn = CType(GridView1.GetRow(rowIndex), OutputColumn)
      LoadFilterTypes(selectedColumn.DataType, selectedColumn.ColumnName)
      Dim filter As EmailColumnFilter = selectedColumn.Filter

      If filter IsNot Nothing Then
        FilterComboBox.EditValue = filter.FilterType
        FilterEditTextbox.Text = filter.FilterText
        ClearFilterButton.Visible = True
      End If
    Next
  End Sub

  ''' <summary>
  ''' Removes the filter from every selected row, then resets the popup and the preview the same way
  ''' OK does.
  ''' </summary>
  Private Sub ClearFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ClearFilterButton.Click
    Try
      'Check set the filter
      For Each rowIndex As Integer In GridView1.GetSelectedRows
        Dim selectedColumn As OutputColumn = CType(GridView1.GetRow(rowIndex), OutputColumn)
        selectedColumn.Filter = Nothing
      Next

      FilterComboBox.SelectedIndex = 0
      FilterEditTextbox.Text = String.Empty

      PopupContainerControl1.OwnerEdit.ClosePopup()
      GridView1.RefreshData()
      FilterComboBox.Text = String.Empty

      RefreshSQLLabel()
    Catch ex As Exception
      MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
    End Try

  End Sub

  ''' <summary>
  ''' Discards the popup input without touching any column filter, so the preview needs no rebuild.
  ''' </summary>
  Private Sub FilterCancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FilterCancelButton.Click
    Try
      FilterComboBox.SelectedIndex = 0
      FilterEditTextbox.Text = String.Empty

      PopupContainerControl1.OwnerEdit.ClosePopup()
      GridView1.RefreshData()
      FilterComboBox.Text = String.Empty
    Catch ex As Exception
      MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
    End Try

  End Sub
  ''' <summary>
  ''' Checks in order: a real connection is chosen, it is not a sending-only account, and any given
  ''' folder exists. Only then does it write properties; any exception keeps the dialog open.
  ''' </summary>
  Private Sub SaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveButton.Click
    Try
      If EmailConnectionManagerComboBox.SelectedItem Is Nothing OrElse EmailConnectionManagerComboBox.SelectedItem.ToString() = SelectConnectionManager OrElse EmailConnectionManagerComboBox.SelectedItem.ToString() = "<Create New ADO.net Connection>" Then
        MessageHandler.ShowMessage("Please select a connection manager", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        Exit Sub
      End If

      ' Looks up the chosen connection by name and casts its inner object to read the account
      ' type; SMTP accounts are rejected.
      If CType(mConnections(EmailConnectionManagerComboBox.SelectedItem.ToString).InnerObject, ZENMEFEN.TaskFactory.EmailConnectionManager.EmailConnectionManager).MailAccountType = Enums.MailAccountTypeEnum.SMTP__For_Sending_Emails Then
        Dim result = MessageHandler.ShowMessage("The connection manager selected does not support incoming messages. You need to choose either an IMAP or POP3 connection.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        Exit Sub
      End If

      ' A blank folder is allowed and is saved as an empty string.
      If DirectoryTextbox.Text.Trim.Length > 0 Then
        If Not IO.Directory.Exists(DirectoryTextbox.Text) Then
          MessageHandler.ShowErrorMessage("'" & DirectoryTextbox.Text & "' does not exist", "Error", Nothing, False)
          Exit Sub
        End If
      End If

      mDesignTimeComponent.SetComponentProperty("EmailConnectionManager", EmailConnectionManagerComboBox.SelectedItem.ToString())
      mDesignTimeComponent.SetComponentProperty("AttachmentsSaveToDirectory", DirectoryTextbox.Text)

      ' Sets both the runtime connection's manager interface and its ID, so the component's
      ' EmailConnection resolves to the chosen manager.
      mMetaData.RuntimeConnectionCollection("EmailConnection").ConnectionManager = DtsConvert.GetExtendedInterface(mConnections(EmailConnectionManagerComboBox.SelectedItem.ToString()))
      mMetaData.RuntimeConnectionCollection("EmailConnection").ConnectionManagerID = mConnections(EmailConnectionManagerComboBox.SelectedItem.ToString()).ID

      ' The "select" placeholder is stored as an empty variable name.
      If Not MessagesVariableComboBox.SelectedItem.ToString = SelectNewVariable Then
        mDesignTimeComponent.SetComponentProperty("MessagesVariable", MessagesVariableComboBox.SelectedItem.ToString())
      Else
        mDesignTimeComponent.SetComponentProperty("MessagesVariable", String.Empty)
      End If

      'Save out the filter representations for the input collection steam
      Dim valueSource As List(Of OutputColumn) = CType(GridControl1.DataSource, List(Of OutputColumn))
      ' The grid's data source is the list built by LoadGridWithColumns, and each entry is matched
      ' to its metadata column by name.
      For Each outputColumnInstance As OutputColumn In valueSource
        Dim metaDataColumn As IDTSOutputColumn100 = mMetaData.OutputCollection(0).OutputColumnCollection(outputColumnInstance.ColumnName)

        With outputColumnInstance
          If (.Filter IsNot Nothing) Then
            ' A filter is saved as XML, and no filter is saved as an empty string, which
            ' LoadGridWithColumns reads back through SetFilterFromXML.
            metaDataColumn.CustomPropertyCollection("Filter").Value = .Filter.ConvertToXML()
          Else
            metaDataColumn.CustomPropertyCollection("Filter").Value = String.Empty
          End If

          metaDataColumn.ErrorRowDisposition = .OnError
          metaDataColumn.TruncationRowDisposition = .OnTruncation
          metaDataColumn.CustomPropertyCollection("UseInOutput").Value = .UseInOutput
        End With

      Next

      ' Closing with OK happens only after all writes succeed.
      Me.DialogResult = System.Windows.Forms.DialogResult.OK
    Catch ex As Exception
      MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
    End Try
  End Sub


#End Region

#Region " Loading "

  ''' <summary>
  ''' Fills the filter-type choices for a column's SSIS data type. Dates get After/Before, 4-byte
  ''' integers get comparisons, and all other types get text matches. Exists and Does Not Exist
  ''' appear only for the column named Attachments.
  ''' </summary>
  Private Sub LoadFilterTypes(ByVal type As DataType, ByVal columnName As String)
    Select Case type
      Case DataType.DT_DATE
        With FilterComboBox.Properties.Items
          .Clear()
          .Add("After")
          .Add("Before")
        End With
      Case DataType.DT_I4
        With FilterComboBox.Properties.Items
          .Clear()
          .Add("Greater Than")
          .Add("Less Than")
          .Add("Equals")
        End With
      Case Else
        With FilterComboBox.Properties.Items
          .Clear()
          .Add("Contains")
          .Add("Equals")
          .Add("Ends With")
          .Add("Starts With")
          If columnName = "Attachments" Then
            .Add("Exists")
            .Add("Does Not Exist")
          End If
        End With
    End Select
  End Sub

  ''' <summary>
  ''' Items 0 and 1 are the two placeholders, so real email connections start at index 2. A
  ''' connection is selected when its ID equals the given ID, and each listed connection is also
  ''' passed to the package's connection service.
  ''' </summary>
  Protected Sub LoadEmailConnectionManagers(ByVal selectedConnectionManager As String)
    EmailConnectionManagerComboBox.Properties.Items.Clear()
    EmailConnectionManagerComboBox.Properties.Items.Add(SelectConnectionManager)
    EmailConnectionManagerComboBox.Properties.Items.Add(CreateNewConnectionManager)

    Dim connectionService As IDtsConnectionService = TryCast(mServiceProvider.GetService(GetType(IDtsConnectionService)), IDtsConnectionService)
    For Each connection As ConnectionManager In mConnections

      If connection.CreationName IsNot Nothing Then

        ' Only connections whose creation name contains EmailConnectionManager are listed; those
        ' with a null creation name are skipped.
        If connection.CreationName.Contains("EmailConnectionManager") Then
          Dim index As Integer = EmailConnectionManagerComboBox.Properties.Items.Add(connection.Name)
          If selectedConnectionManager = connection.ID Then
            EmailConnectionManagerComboBox.SelectedIndex = index
          End If
          connectionService.AddConnectionToPackage(connection)
        End If

      End If

    Next

    ' An empty ID, or one that matches no listed connection, shows the placeholder at index 0.
    If selectedConnectionManager.Length = 0 OrElse EmailConnectionManagerComboBox.SelectedIndex < 2 Then
      EmailConnectionManagerComboBox.SelectedIndex = 0
    End If
  End Sub
  ''' <summary>
  ''' Restores the saved settings in order: connection, folder, columns, disposition choices and
  ''' variable list, then the saved variable and header text, and finally the preview.
  ''' </summary>
  Private Sub EmailSourceForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    Try

      ' The stored ID of the EmailConnection runtime connection, which LoadEmailConnectionManagers
      ' compares against each connection's ID.
      Dim connectionManagerID As String = GetConnectionManagerID("EmailConnection", mMetaData)
      'Load the connection managers
      LoadEmailConnectionManagers(connectionManagerID)

      Dim attachmentDirectoryProperty As IDTSCustomProperty100 = mMetaData.CustomPropertyCollection("AttachmentsSaveToDirectory")
      If attachmentDirectoryProperty IsNot Nothing Then
        ' The textbox is set only when the stored folder is non-empty.
        Select Case True
          Case attachmentDirectoryProperty.Value.ToString().Length > 0
            DirectoryTextbox.Text = attachmentDirectoryProperty.Value.ToString()
        End Select
      End If

      'Load the column information
      LoadGridWithColumns()
      ' Fills the lookup used by the grid's error and truncation columns with the row disposition
      ' values.
      Me.LoadComboBoxWithEnum(RepositoryItemLookUpEdit2, GetType(DTSRowDisposition), "Selection", "RD")

      'Load the output variables
      LoadVariablesIntoComboBox(MessagesVariableComboBox, String.Empty, mVariables, System.TypeCode.Object)

      SetAutoCompleteMode(DirectoryTextbox, AutoCompleteSource.FileSystem, AutoCompleteMode.Suggest)

      ' Runs after the variable list is loaded, so the saved name can be matched to an existing
      ' item.
      Dim optionalPO As IDTSCustomProperty100 = mMetaData.CustomPropertyCollection("MessagesVariable")
      If optionalPO IsNot Nothing Then
        If optionalPO.Value.ToString().Length > 0 Then
          MessagesVariableComboBox.SelectedItem = optionalPO.Value.ToString()
        End If
      End If

      TaskNameLabel.Text = "Email Source"
      TaskDescriptionLabel.Text = "Configure the properties below to read email messages from an email account"
      IconPictureBox.Image = My.Resources.EmailSource_small

      RefreshSQLLabel()

    Catch ex As Exception
      MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
    End Try
  End Sub

  ''' <summary>
  ''' Builds one OutputColumn per column of the first output, copying its filter, dispositions,
  ''' UseInOutput flag and data type. The list becomes the grid source that Save later walks.
  ''' </summary>
  Private Sub LoadGridWithColumns()
    Dim outputColumnCollection As List(Of OutputColumn) = New List(Of OutputColumn)
    For Each sourceColumn As IDTSOutputColumn100 In mMetaData.OutputCollection(0).OutputColumnCollection
      Dim item As New OutputColumn
      With item
        .ColumnName = sourceColumn.Name
        .SetFilterFromXML(sourceColumn.CustomPropertyCollection("Filter").Value.ToString)

        .OnError = sourceColumn.ErrorRowDisposition
        .OnTruncation = sourceColumn.TruncationRowDisposition
        .UseInOutput = Convert.ToBoolean(sourceColumn.CustomPropertyCollection("UseInOutput").Value)
        .DataType = sourceColumn.DataType
      End With
      outputColumnCollection.Add(item)
    Next

    GridControl1.DataSource = outputColumnCollection
  End Sub

  Private Function WrapWithVariableIfExists(ByVal filterText As String) As String
    Dim retValue As String = filterText
    If filterText.Contains("@@") Then
      Dim variableRegex As Regex = New Regex("@@([a-zA-Z0-9_]+)(\s|$)")
      Dim variableName As String = variableRegex.Match(filterText).Groups(1).Captures(0).Value

      Try
        Dim variableItem As Variable = mVariables.Item(variableName)

        retValue = String.Format("(Value of Variable '{0}')", variableName)
      Catch exVariableNotFound As Exception
        'The variable does not exist
      End Try
    End If

    WrapWithVariableIfExists = retValue
  End Function


  Private Sub RefreshSQLLabel()
    Dim whereFilterStatement As String = String.Empty
    'Iterate through the items and refresh the where clause
    For rowHandle As Integer = 0 To GridView1.RowCount - 1
      Dim selectedColumn As OutputColumn = CType(GridView1.GetRow(rowHandle), OutputColumn)

      ' Called for each row, so the filter-type list is left holding the choices for the last grid
      ' row.
      LoadFilterTypes(selectedColumn.DataType, selectedColumn.ColumnName)

      Dim uiFilter = selectedColumn.Filter
      If (uiFilter IsNot Nothing) Then
        If whereFilterStatement.Length > 0 Then
          whereFilterStatement &= " <b>AND</b> "
        End If
        'Build the actual statement
        whereFilterStatement &= String.Format("'{0}' <i>{1}</i> '{2}'", selectedColumn.ColumnName, uiFilter.FilterType, WrapWithVariableIfExists(uiFilter.FilterText))
      End If
    Next

    If whereFilterStatement.Length > 0 Then
      whereFilterStatement = " <b>WHERE</b> " & whereFilterStatement
    End If

    SqlLabel.Text = BASE_SQL_STRING & whereFilterStatement

  End Sub

  ''' <summary>
  ''' Choosing the create-new item opens the designer's connection dialog. When a connection comes
  ''' back, the list is rebuilt with it selected.
  ''' </summary>
  Private Sub EmailConnectionManagerComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles EmailConnectionManagerComboBox.SelectedIndexChanged
    If EmailConnectionManagerComboBox.SelectedItem Is Nothing Then Exit Sub
    If EmailConnectionManagerComboBox.SelectedItem.ToString() = CreateNewConnectionManager Then
      Dim connectionService As IDtsConnectionService = TryCast(mServiceProvider.GetService(GetType(IDtsConnectionService)), IDtsConnectionService)
      If connectionService IsNot Nothing Then
        Dim connection As ArrayList = connectionService.CreateConnection("EmailConnectionManager")
        If connection IsNot Nothing AndAlso connection.Count > 0 Then
          Dim newConnection As ConnectionManager = TryCast(connection(0), ConnectionManager)
          LoadEmailConnectionManagers(newConnection.ID)
        End If
      End If

    End If
  End Sub

#End Region

#Region " Grid "
  ''' <summary>
  ''' Filtered rows are shown light green and others white; negative handles, such as group rows,
  ''' are left unstyled.
  ''' </summary>
  Private Sub GridView1_RowStyle(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.RowStyleEventArgs) Handles GridView1.RowStyle

    Dim View As GridView = CType(sender, GridView)
    If (e.RowHandle >= 0) Then
      If CType(View.GetRow(e.RowHandle), OutputColumn).Filter IsNot Nothing Then
        e.Appearance.BackColor = Color.LightGreen
      Else
        e.Appearance.BackColor = Color.White
      End If
    End If

  End Sub

#End Region

#Region " Directory Search "

  ''' <summary>
  ''' Opens a folder browser and copies the chosen path into the attachments folder box.
  ''' </summary>
  Private Sub DirectoryTextbox_ButtonPressed(sender As Object, e As ButtonPressedEventArgs) Handles DirectoryTextbox.ButtonPressed
    Try
      Dim dir As New FolderBrowserDialog()
      dir.Description = "Attachments Directory"
      If dir.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
        DirectoryTextbox.Text = dir.SelectedPath
      End If
    Catch ex As Exception
      MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
    End Try
  End Sub

#End Region

  ''' <summary>
  ''' Choosing the create-new item prompts for a User-namespace Object variable named Messages.
  ''' Cancelling returns to index 0; otherwise the list is reloaded with the new variable selected
  ''' as Namespace::Name.
  ''' </summary>
  Private Sub MessagesVariableComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MessagesVariableComboBox.SelectedIndexChanged
    Try
      If MessagesVariableComboBox.SelectedItem Is Nothing Then Exit Sub
      If MessagesVariableComboBox.SelectedItem.ToString() = CreateNewVariable Then
        Dim variableService As IDtsVariableService = TryCast(mServiceProvider.GetService(GetType(IDtsVariableService)), IDtsVariableService)
        Dim ssisContainer As DtsContainer = Nothing
        Dim newVariable As Variable = variableService.PromptAndCreateVariable(Me, ssisContainer, "Messages", "User", GetType(Object))
        If (newVariable Is Nothing) Then
          MessagesVariableComboBox.SelectedIndex = 0
        Else
          LoadVariablesIntoComboBox(MessagesVariableComboBox, String.Format("{0}::{1}", newVariable.Namespace, newVariable.Name), mVariables, System.TypeCode.Object)
        End If
      End If
    Catch ex As Exception
      MessageHandler.ShowErrorMessage(ex, "Error", Nothing, False)
    End Try
  End Sub
End Class
End Namespace
