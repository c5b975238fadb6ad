' Provides the design-time editor dialog for the data cleansing transform. It reads each input
' column's stored Action and ActionParameters custom properties into DataCleansingInputColumn
' objects, hands them to the action grid, and on Save writes the grid's columns back as custom
' properties. The constructor stores the connections, variables, metadata and service provider and
' instantiates the design-time component before the load calls run, because the loaded columns
' need those references. Saving clears every input column's custom properties before rewriting
' them, then reinitializes the component metadata and closes the dialog with OK.
Imports ZENMEFEN.TaskFactory.DataCleansingTransform
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime
Imports ZENMEFEN.TaskFactory.Enums


Namespace DataCleansingTransform.UI
Public Class DataCleansingForm

#Region " Global Declarations and Properties"

    Private mConnections As Microsoft.SqlServer.Dts.Runtime.Connections = Nothing
    Private mVariables As Variables = Nothing
    Private mMetaData As IDTSComponentMetaData100 = Nothing
    ''' <summary>
    ''' Design-time wrapper from mMetaData.Instantiate; every grid column gets a reference to it,
    ''' and Save calls ReinitializeMetaData on it.
    ''' </summary>
    Private mDesignTimeComponent As CManagedComponentWrapper = Nothing
    Private mServiceProvider As System.IServiceProvider

    ''' <summary>
    ''' The getter always returns False and the empty setter discards any assignment, so the value
    ''' cannot change.
    ''' </summary>
    Protected Overrides Property IsFreeTask() As Boolean
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)
            ' Override so that the UI does not show the Free Task image
        End Set
    End Property
    Protected Overrides Property HelpLinkURL() As String
        Get
            Return "taskfactory-help-datacleansing"
        End Get
        Set(ByVal value As String)
            ' Override so that the UI links to the correct Help URL
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Any exception while loading is shown as an error message rather than thrown, so the dialog
    ''' still opens, and the loading screen is hidden on both paths.
    ''' </summary>
    Public Sub New(ByVal connections As Connections, ByVal variables As Variables, ByVal metaData As IDTSComponentMetaData100, ByVal serviceProvider As System.IServiceProvider)

        ' Shows the loading screen to load the themes for the grids.
        Me.ShowLoading("DevExpress.XtraGrid", "")

        ' Sets the skintype to black.
        Try
            ' Skin setup failures are swallowed, so a theme problem does not stop the dialog from
            ' being built.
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
            ' Instantiate must run before LoadInputColumnGrid, which passes this wrapper to each
            ' column object it creates.
            mDesignTimeComponent = Me.mMetaData.Instantiate
            LoadInputColumnGrid()
            LoadOutputColumnGrid()
            LoadSavedProperties()
            ' Reads the input's current row disposition into the combo through the
            ' ErrorHandlingOption setter; for example, RD_RedirectRow selects index 2.
            ErrorHandlingOption = DataCleansingInput.ErrorRowDisposition


        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
        End Try
        ' Hides the loading screen
        Me.HideLoading()
    End Sub

#Region " Private Methods "

    ''' <summary>
    ''' Builds the grid's column list from the first input only. A column is listed only if its
    ''' Action property can be read, and a missing ActionParameters property leaves the parameter
    ''' XML empty.
    ''' </summary>
    Private Sub LoadInputColumnGrid()

        Dim inputColumnCollection As IDTSInputColumnCollection100 = Me.mMetaData.InputCollection(0).InputColumnCollection

        ' Create a list of the current Replace Columns
        Dim replaceColumns As New Generic.List(Of DataCleansingInputColumn)

        Dim actionParametersString As String = ""
        Dim replaceInputColumn As DataCleansingInputColumn
        For Each inputColumn As IDTSInputColumn100 In inputColumnCollection
            Dim dataCleansingAction As DataCleansingActionEnum = Nothing
            ' Columns with an empty property collection are skipped. A Nothing collection enters
            ' the block, but the Action lookup then throws and Continue For skips that column.
            If inputColumn.CustomPropertyCollection Is Nothing OrElse inputColumn.CustomPropertyCollection.Count <> 0 Then
                Try
                    dataCleansingAction = inputColumn.CustomPropertyCollection("Action").Value
                Catch ex As Exception
                    ' We'll throw this error when there are columns without the "Action" property set.  It's OK though.
                    Continue For
                End Try
                ' Reset for each column so that a previous column's parameters are not carried
                ' into a column lacking the property.
                actionParametersString = ""
                Try
                    actionParametersString = inputColumn.CustomPropertyCollection("ActionParameters").Value.ToString
                Catch ex As Exception
                    ' We'll throw this error when there are columns without the "ActionParameters" property set.
                    ' Do nothing with this exception
                End Try

                ' Create a replace input column and load the properties
                replaceInputColumn = New DataCleansingInputColumn
                With replaceInputColumn
                    .Name = inputColumn.Name
                    ' Name and OriginalColumnName start out equal; LineageID is what
                    ' SaveComponentProperties later uses to find the column again.
                    .OriginalColumnName = inputColumn.Name
                    .MetaData = mMetaData
                    .DesignTimeComponent = mDesignTimeComponent
                    .ServiceProvider = mServiceProvider
                    .ColumnProperties = SharedMethods.LoadColumnProperties(inputColumn)
                    .Action = dataCleansingAction
                    .LineageID = inputColumn.LineageID
                    .CodePage = inputColumn.CodePage
                    .DataType = inputColumn.DataType
                    .Length = inputColumn.Length
                    Try
                        ' A failure while reading parameters is reported, but the column is still
                        ' added to the list.
                        .LoadParametersFromXml(actionParametersString)
                    Catch ex As Exception
                        MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
                    End Try
                End With
                replaceColumns.Add(replaceInputColumn)
            End If
        Next
        ' The grid's ReplaceColumns list, filled from here, is what SaveComponentProperties reads
        ' back.
        DataCleansingActionGrid1.LoadGrid(replaceColumns, mMetaData, mVariables)

    End Sub

    Private Sub LoadOutputColumnGrid()

    End Sub

    Private Sub LoadSavedProperties()

    End Sub


#End Region

#Region " Public Methods "

#End Region

#Region " Events "

    ''' <summary>
    ''' Properties are written before ReinitializeMetaData runs. On any exception the error is shown
    ''' and DialogResult stays unset, so the dialog remains open.
    ''' </summary>
    Private Sub SaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Save_Button.Click
        Try
            SaveComponentProperties()
            mDesignTimeComponent.ReinitializeMetaData()
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try

    End Sub
    ''' <summary>
    ''' Every input column first loses all custom properties. Only columns listed in the grid then
    ''' get Action and ActionParameters back, so a column no longer in the grid ends up with none.
    ''' </summary>
    Public Sub SaveComponentProperties()

        Dim errorOutputRedirect As DTSRowDisposition = Me.mMetaData.OutputCollection(1).ErrorRowDisposition

        ' Remove all custom properties
        For Each inputColumn As IDTSInputColumn100 In Me.mMetaData.InputCollection(0).InputColumnCollection
            inputColumn.CustomPropertyCollection.RemoveAll()
        Next

        For Each replaceInputColumn As DataCleansingInputColumn In Me.DataCleansingActionGrid1.ReplaceColumns
            ' Matched by the lineage ID captured at load, so the lookup does not depend on the
            ' column's name.
            Dim inputColumn As IDTSInputColumn100 = Me.mMetaData.InputCollection(0).InputColumnCollection.GetInputColumnByLineageID(replaceInputColumn.LineageID)
            ' Copy properties to IDTSInputColumn100
            Dim collection As IDTSCustomPropertyCollection100 = inputColumn.CustomPropertyCollection
            SharedMethods.CreateCustomPropertyInCollection(collection, "Action", "", replaceInputColumn.Action, GetType(Enums.DataCleansingActionEnum).AssemblyQualifiedName, False, False)

            ' Copy properties to IDTSInputColumn100
            collection = inputColumn.CustomPropertyCollection
            ' This XML is what LoadInputColumnGrid passes to LoadParametersFromXml when the dialog
            ' next opens.
            SharedMethods.CreateCustomPropertyInCollection(collection, "ActionParameters", "", replaceInputColumn.ConvertParametersToXml, "", False, False)
        Next
        ' Written to the first input, the same place the constructor read it from.
        Me.DataCleansingInput.ErrorRowDisposition = ErrorHandlingOption
    End Sub


    Private ReadOnly Property DataCleansingInput() As IDTSInput100
        Get
            Return mMetaData.InputCollection(0)
        End Get
    End Property

    Private ReadOnly Property DataCleansingOutput() As IDTSOutput100
        Get
            Return mMetaData.OutputCollection(0)
        End Get
    End Property

    ''' <summary>
    ''' Output index 1 is used as the error output; SaveComponentProperties reads the same index.
    ''' </summary>
    Private ReadOnly Property ErrorOutput() As IDTSOutput100
        Get
            Return mMetaData.OutputCollection(1)
        End Get
    End Property


    ''' <summary>
    ''' Maps the combo index to a row disposition: 1 gives fail, 2 gives redirect and 3 gives
    ''' ignore, while 0 or no selection (-1) gives RD_NotUsed. The setter reverses this mapping and
    ''' sends any other disposition to index 0.
    ''' </summary>
    Private Property ErrorHandlingOption() As DTSRowDisposition
        Get
            Select Case cmbErrorHandling.SelectedIndex
                Case 1 ' Fail
                    Return DTSRowDisposition.RD_FailComponent
                Case 2 ' Error output
                    Return DTSRowDisposition.RD_RedirectRow
                Case 3 ' Ignore rows
                    Return DTSRowDisposition.RD_IgnoreFailure
                Case Else ' Default
                    Return DTSRowDisposition.RD_NotUsed
            End Select
        End Get
        Set(ByVal value As DTSRowDisposition)
            Select Case value
                Case DTSRowDisposition.RD_FailComponent ' Fail
                    cmbErrorHandling.SelectedIndex = 1
                Case DTSRowDisposition.RD_RedirectRow ' Error output
                    cmbErrorHandling.SelectedIndex = 2
                Case DTSRowDisposition.RD_IgnoreFailure ' Ignore rows
                    cmbErrorHandling.SelectedIndex = 3
                Case Else ' Default
                    cmbErrorHandling.SelectedIndex = 0
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Cancel makes Edit in the component UI return False.
    ''' </summary>
    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub


    Private Sub DataCleansingForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try


            ' With no input, or an input without columns, the user is told to add one and the form
            ' is closed. The label and icon setup below still executes after Close.
            If mMetaData.InputCollection.Count = 0 OrElse mMetaData.InputCollection(0).InputColumnCollection.Count = 0 Then
                MessageHandler.ShowMessage("You need to add an input to the data cleansing transform before you can edit the properties.", "Add Input", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                Me.Close()
            End If

            TaskNameLabel.Text = "Data Cleansing"
            TaskDescriptionLabel.Text = "Configure various data cleansing actions"

            IconPictureBox.Image = CType(My.Resources.ResourceManager.GetObject("DataCleansingTransform_small"), System.Drawing.Image)

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try

    End Sub

#End Region

End Class
End Namespace
