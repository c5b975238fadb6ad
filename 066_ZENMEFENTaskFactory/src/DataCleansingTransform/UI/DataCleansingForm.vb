' Gives a settings form for a pipeline component's data cleansing actions, one row per input
' column. The constructor stores the connections, variables and metadata it is given, builds the
' design-time wrapper, and reads each column's "Action" and "ActionParameters" custom properties
' into DataCleansingInputColumn objects for the grid. It also loads the first input's error row
' disposition into the combo box. Saving clears every column's custom properties, writes back the
' rows the grid returns and the chosen disposition, then reinitializes the component's metadata.
' All column and error handling work uses the first input, at index 0, and the Load handler closes
' the form when that input or its columns are missing.
#Region " Imports "

Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper
#End Region

Namespace DataCleansingTransform.UI
Public Class DataCleansingForm

#Region " Variables "

    Private _connections As Microsoft.SqlServer.Dts.Runtime.Connections = Nothing
    Private _variables As Microsoft.SqlServer.Dts.Runtime.Variables = Nothing
    Private _metadata As IDTSComponentMetaData100 = Nothing
    ''' <summary>
    ''' Design-time wrapper created from _metadata in the constructor; the Save handler casts it to
    ''' reinitialize metadata after properties are written.
    ''' </summary>
    Private _instance As CManagedComponentWrapper = Nothing
    Private _serviceProvider As System.IServiceProvider

#End Region

#Region " Properties "

    ''' <summary>
    ''' Keep track of whether or not this is a free task
    ''' </summary>
    Protected Overrides Property IsFreeTask() As Boolean
        Get
            ' Always reports False; the setter below discards any assigned value.
            Return False
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    Protected Overrides Property HelpLinkURL() As String
        Get
            ' Fixed help key; assignments are ignored.
            Return "taskfactory-help-datacleansing"
        End Get
        Set(ByVal value As String)

        End Set
    End Property

#End Region


#Region " Constructor "
    Public Sub New(ByVal connections As Microsoft.SqlServer.Dts.Runtime.Connections, ByVal variables As Microsoft.SqlServer.Dts.Runtime.Variables, ByVal metadata As IDTSComponentMetaData100, ByVal serviceProvider As System.IServiceProvider)
        MyBase.New()

        ' The loading indicator is hidden after the second Try block, so it is dismissed even when
        ' column loading fails, since that failure is caught and shown.
        BaseForm.ShowLoading("DevExpress.XtraGrid", "")

        ' A failure while applying the skin is swallowed, so the form still opens with the default
        ' look.
        Try
            DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Black"
            DevExpress.Skins.SkinManager.EnableFormSkins()
            DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()
        Catch ex As Exception

        End Try

        InitializeComponent()

        ' The fields must be assigned before LoadColumns, which reads _metadata and _variables.
        Try
            _connections = connections
            _variables = variables
            _metadata = metadata
            _serviceProvider = serviceProvider
            _instance = _metadata.Instantiate()
            LoadColumns()
            ' Runs after InitializeComponent because the setter selects an item in
            ' cmbErrorHandling.
            ErrorRowDisposition = ErrorHandlingInput.ErrorRowDisposition
        Catch ex As Exception
            Call MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
        End Try

        BaseForm.HideLoading()

    End Sub

#End Region


#Region " Methods "

    ''' <summary>
    ''' Load input columns into the grid
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadColumns()

        ' Get the input columns
        Dim inputs As IDTSInputCollection100 = _metadata.InputCollection()
        ' Only the first input's columns are read; an empty collection makes this throw, which the
        ' constructor catches and reports.
        Dim input As IDTSInput100 = inputs.Item(0)
        ' Open collection to place in the grid
        Dim cols As New System.Collections.Generic.List(Of DataCleansingInputColumn)
        Dim userSpecifications As String = ""
        Dim ic1 As DataCleansingInputColumn
        For Each column As IDTSInputColumn100 In input.InputColumnCollection()
            ' Set default action
            Dim action As Enums.DataCleansingActionEnum = Enums.DataCleansingActionEnum.NoAction
            ' A column with no custom properties is skipped, as is one whose "Action" read throws
            ' below, so columns never saved with an action are not passed to the grid.
            If Not column.CustomPropertyCollection Is Nothing Then
                Select Case column.CustomPropertyCollection.Count
                    Case 0
                        Continue For
                End Select
            End If
            Try
                ' Get the action from the collection 
                action = column.CustomPropertyCollection("Action").Value
            Catch
                ' No action specified
                Continue For
            End Try
            ' Reset for each column so a missing parameter property does not reuse the previous
            ' column's value.
            userSpecifications = ""
            Try
                ' Get user-specified parameter, if available 
                userSpecifications = column.CustomPropertyCollection("ActionParameters").Value.ToString()
            Catch
                ' No parameters 
            End Try
            ' Include only those columns that meet necessary criteria 
            ic1 = New DataCleansingInputColumn
            With ic1
                .Name = column.Name
                .Action = action
                ' Set any properties for data cleansing columns 
                .LineageID = column.LineageID
                .CodePage = column.CodePage
                .DataType = column.DataType
                .Length = column.Length
                ' Set user params 
                Try
                    ' A parse failure is reported, but the column is still added with its name,
                    ' action and type data.
                    .LoadParametersFromXml(userSpecifications)
                Catch ex As Exception
                    MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
                End Try
            End With
            ' Add new column to our column collection
            cols.Add(ic1)
        Next
        ' Add all columns to grid 
        DataCleansingActionGrid1.LoadGrid(cols, _metadata, _variables)

    End Sub

    ''' <summary>
    ''' Validate and save grid values into metadata
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Save_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Save_Button.Click
        ' Properties are written before ReinitializeMetaData so it sees the new values;
        ' DialogResult becomes OK only if both steps succeed, otherwise the error is shown and the
        ' form stays open.
        Try

            ' Save metadata
            Me.SaveComponentProperties()
            ' Reinitialize MetaData
            DirectCast(_instance, IDTSDesigntimeComponent100).ReinitializeMetaData()
            ' Return the value to OK
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Catch ex As Exception
            Call MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub


#End Region

#Region " Grid field methods "

    ''' <summary>
    ''' Clearing first means a column missing from ReplaceColumns ends with no custom properties.
    ''' For example, with columns A and B set up but only A returned by the grid, B loses "Action"
    ''' and is skipped by LoadColumns next time.
    ''' </summary>
    Public Sub SaveComponentProperties()

        ' Clear the existing custom properties of the input columns
        For Each ic As IDTSInputColumn100 In _metadata.InputCollection()(0).InputColumnCollection()
            ic.CustomPropertyCollection.RemoveAll()
        Next

        ' Add new attributes taken from grid
        For Each column As DataCleansingInputColumn In DataCleansingActionGrid1.ReplaceColumns
            ' Grid rows are matched to pipeline columns by LineageID rather than by name or
            ' position.
            Dim ic1 As IDTSInputColumn100 = _metadata.InputCollection()(0).InputColumnCollection().GetInputColumnByLineageID(column.LineageID)
            ' Add our custom attributes to capture actions and params
            ZENMEFEN.TaskFactory.SharedMethods.CreateCustomPropertyInCollection(ic1.CustomPropertyCollection, "Action", "", column.Action, GetType(ZENMEFEN.TaskFactory.Enums.DataCleansingActionEnum).AssemblyQualifiedName, False, False)
            ' ContainsID marks that the parameter XML holds column identifiers that the pipeline
            ' tracks.
            ZENMEFEN.TaskFactory.SharedMethods.CreateCustomPropertyInCollection(ic1.CustomPropertyCollection, "ActionParameters", "", column.ConvertParametersToXml(), "", False, False).ContainsID = True
        Next


        ' Save error handling configuration
        ErrorHandlingInput.ErrorRowDisposition = ErrorRowDisposition

    End Sub

#End Region

#Region " Properties "

    ''' <summary>
    ''' The same input that supplies the columns, so error handling is stored on input 0.
    ''' </summary>
    Private ReadOnly Property ErrorHandlingInput() As IDTSInput100
        Get
            Return _metadata.InputCollection(0)
        End Get
    End Property

    Private ReadOnly Property ErrorHandlingOutput() As IDTSOutput100
        Get
            Return _metadata.OutputCollection(0)
        End Get
    End Property

    ''' <summary>
    ''' Second output of the component, at index 1.
    ''' </summary>
    Private ReadOnly Property DataCleansingContainerOutput() As IDTSOutput100
        Get
            Return _metadata.OutputCollection(1)
        End Get
    End Property

    ''' <summary>
    ''' Maps combo positions to dispositions; for example, index 2 gives RD_RedirectRow, while index
    ''' 0 or no selection (-1) gives RD_NotSet.
    ''' </summary>
    Private Property ErrorRowDisposition() As DTSRowDisposition
        Get
            Select Case cmbErrorHandling.SelectedIndex
                Case 1 ' Fail Component
                    Return DTSRowDisposition.RD_FailComponent
                Case 2 ' redirect to error
                    Return DTSRowDisposition.RD_RedirectRow
                Case 3 ' Ignore failure
                    Return DTSRowDisposition.RD_IgnoreFailure
                Case Else
                    Return DTSRowDisposition.RD_NotSet
            End Select
        End Get
        Set(ByVal value As DTSRowDisposition)
            ' Any value other than the three handled ones, RD_NotSet included, selects index 0, so
            ' a read followed by a write keeps the three named choices.
            Select Case value
                Case DTSRowDisposition.RD_FailComponent
                    cmbErrorHandling.SelectedIndex = 1
                Case DTSRowDisposition.RD_RedirectRow
                    cmbErrorHandling.SelectedIndex = 2
                Case DTSRowDisposition.RD_IgnoreFailure
                    cmbErrorHandling.SelectedIndex = 3
                Case Else
                    cmbErrorHandling.SelectedIndex = 0
            End Select
        End Set
    End Property

#End Region

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        ' Close the form without saving
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub DataCleansingForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' OrElse stops before the column count is read when the component has no input.
            If _metadata.InputCollection.Count = 0 OrElse _metadata.InputCollection(0).InputColumnCollection.Count = 0 Then
                MessageHandler.ShowMessage("You need to add an input to the data cleansing transform before you can edit the properties.", "Add Input", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
                Me.Close()
            End If
            TaskNameLabel.Text = "Data Cleansing"
            TaskDescriptionLabel.Text = "Configure various data cleansing actions"
            IconPictureBox.Image = My.Resources.DataCleansingTransform_small
        Catch ex As Exception
            Call MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub
End Class
End Namespace
