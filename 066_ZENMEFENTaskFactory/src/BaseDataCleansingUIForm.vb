' Lets a user edit, at design time, the cleansing action, output action and action parameters for
' each column of a data flow component's first input, plus how that input handles row errors. The
' constructor reads each input column's custom properties into a list of DataCleansingInputColumn
' rows and binds it to the grid. A popup editor in the grid opens on the selected row: QueryPopUp
' loads that row into the action picker, the OK button writes the picker back to the row, and
' m_dialogResult tells the close-up handlers whether to accept the edit. ApplyButton copies the
' selected row's settings to other rows. Save rewrites the components' custom properties from the
' bound list and reinitializes the metadata.
#Region "Imports"
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports ZENMEFEN.TaskFactory.DataCleansingTransform.UI
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors
Imports ZENMEFEN.TaskFactory.Enums
Imports DevExpress.XtraEditors.Repository

#End Region

Public Class BaseDataCleansingUIForm

#Region "Form Level Variables"


    Private m_connections As Connections = Nothing
    Private m_variables As Variables = Nothing
    ''' <summary>
    ''' Component metadata that every property read and write goes through; only input 0 and its
    ''' columns are used for column settings.
    ''' </summary>
    Private m_metaData As IDTSComponentMetaData100 = Nothing
    ''' <summary>
    ''' Design-time wrapper from Instantiate, kept so Save can call ReinitializeMetaData after
    ''' properties are rewritten.
    ''' </summary>
    Private m_designTimeInstance As CManagedComponentWrapper = Nothing
    Private m_serviceProvider As IServiceProvider
    ''' <summary>
    ''' Set to Cancel whenever a popup opens and to OK only by the OK button, so the close-up
    ''' handlers can tell an OK close from any other close.
    ''' </summary>
    Private m_dialogResult As DialogResult

#End Region

#Region "Properties"

    ''' <summary>
    ''' Grid row being edited, set by QueryPopUp and ApplyButton; it is the same object held in the
    ''' grid's list, so writing to it changes the bound data.
    ''' </summary>
    Public CurrentColumn As DataCleansingTransform.DataCleansingInputColumn
    Public CurrentAction As DataCleansingActionEnum

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Designer-only constructor; m_metaData stays Nothing, which the Load handler checks before
    ''' looking at inputs.
    ''' </summary>
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Shows a loading indicator, applies the skin, builds the controls, then loads the grid and
    ''' error setting; HideLoading runs after the catch, so the indicator is removed even when
    ''' loading fails.
    ''' </summary>
    Public Sub New(ByVal connections As Connections, ByVal variables As Variables, ByVal metaData As IDTSComponentMetaData100, ByVal serviceProvider As IServiceProvider)
        BaseForm.ShowLoading("DevExpress.XtraGrid", "")

        ' Skin failures are swallowed so the form still opens unskinned.
        Try
            DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Black"
            DevExpress.Skins.SkinManager.EnableFormSkins()
            DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()
        Catch ex As Exception
        End Try

        ' This call is required by the designer.
        InitializeComponent()

        Try
            m_connections = connections
            m_variables = variables
            m_metaData = metaData
            m_serviceProvider = serviceProvider

            m_designTimeInstance = m_metaData.Instantiate()

            ' Needs m_metaData set above; a component with no inputs throws here and lands in the
            ' catch below.
            LoadInputColumnGrid()

            ' Pushes the first input's disposition into cmbErrorHandling through the property's
            ' index mapping.
            InputErrorRowDisposition = currentInput.ErrorRowDisposition

            BaseDataCleansingActionPicker1.InitializeMembers(m_metaData, m_variables)

            ' Selects the first scope entry so ApplyButton has non-empty text by default.
            ApplyActionComboBox.SelectedIndex = 0
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
        End Try

        BaseForm.HideLoading()
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Lets a derived form choose which action XML file and enum group the picker offers; it only
    ''' forwards.
    ''' </summary>
    Protected Sub SetActions(ByVal actionXmlFileName As String, ByVal enumGroupName As String)
        BaseDataCleansingActionPicker1.SetActions(actionXmlFileName, enumGroupName)
    End Sub

    ''' <summary>
    ''' Builds one row per column of the first input, reading Action, OutputAction and
    ''' ActionParameters in separate Try blocks so a missing property falls back to its default
    ''' without dropping the column.
    ''' </summary>
    Private Sub LoadInputColumnGrid()
        'Load Input Columns into Grid

        Dim inputs As IDTSInputCollection100 = m_metaData.InputCollection
        Dim firstInput As IDTSInput100 = inputs(0)
        Dim input As IDTSInput100 = firstInput
        Dim columns As New List(Of DataCleansingTransform.DataCleansingInputColumn)
        Dim parametersXml As String = ""

        For Each scdInputColumn As IDTSInputColumn100 In input.InputColumnCollection
            Dim action As DataCleansingActionEnum = Nothing

            Try
                ' A missing or unconvertible Action property yields NoAction.
                action = DirectCast(scdInputColumn.CustomPropertyCollection.Item("Action").Value, DataCleansingActionEnum)
            Catch
                ' Property doesn't exist
                action = DataCleansingActionEnum.NoAction
            End Try

            ' Stays ReplaceColumn if the OutputAction property cannot be read below.
            Dim outputAction As OutputActionEnum = OutputActionEnum.ReplaceColumn

            'For some reason this is throwing an error about the property being used by an expression, this is showing up in a different version of visual studio with the tablefactory version
            Try
                outputAction = DirectCast(scdInputColumn.CustomPropertyCollection("OutputAction").Value, OutputActionEnum)
            Catch ex As Exception
            End Try

            Try
                ' Reset on every pass so a column without ActionParameters does not reuse the
                ' previous column's XML.
                parametersXml = String.Empty

                parametersXml = scdInputColumn.CustomPropertyCollection("ActionParameters").Value.ToString()
            Catch
                ' Property doesn't exist
            End Try

            Dim dataCleansingCol As New DataCleansingTransform.DataCleansingInputColumn

            dataCleansingCol.Name = scdInputColumn.Name
            dataCleansingCol.Action = action
            dataCleansingCol.OutputAction = outputAction
            dataCleansingCol.LineageID = scdInputColumn.LineageID
            dataCleansingCol.CodePage = scdInputColumn.CodePage
            dataCleansingCol.DataType = scdInputColumn.DataType
            dataCleansingCol.Length = scdInputColumn.Length

            Try
                ' Empty XML leaves the row's parameters as the new object created them.
                If Not String.IsNullOrEmpty(parametersXml) Then
                    dataCleansingCol.LoadParametersFromXml(parametersXml)
                End If
            Catch ex As Exception

                ' A parameter parse failure is reported but the column is still added below.
                Dim errorMessage As String = ex.Message

                MessageHandler.ShowErrorMessage(errorMessage, "Error", Nothing, False)
            End Try

            columns.Add(dataCleansingCol)

        Next

        ' SaveComponentProperties and ApplyButton later read this list back from the DataSource.
        InputColumnsGrid.DataSource = columns
    End Sub

    ''' <summary>
    ''' OwnerEdit is the editor hosting the popup and is Nothing when no popup is shown.
    ''' </summary>
    Private Sub CancelPopupEdit()
        If PopupContainerControl1.OwnerEdit IsNot Nothing Then
            CType(PopupContainerControl1.OwnerEdit, PopupBaseEdit).CancelPopup()
        End If
    End Sub

    Private Sub ClosePopupEdit()
        If PopupContainerControl1.OwnerEdit IsNot Nothing Then
            CType(PopupContainerControl1.OwnerEdit, PopupBaseEdit).ClosePopup()
        End If
    End Sub

    ''' <summary>
    ''' m_dialogResult must be OK before ClosePopupEdit so CloseUp and QueryCloseUp accept the
    ''' close; the picker is saved into the row first.
    ''' </summary>
    Private Sub cmdPopupEditOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPopupEditOK.Click
        Try
            m_dialogResult = DialogResult.OK

            'Copy values from control back to the column

            OnSaveAction()

            ClosePopupEdit()
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the picker's three values into CurrentColumn and redraws the grid; CurrentColumn must
    ''' not be Nothing.
    ''' </summary>
    Public Sub OnSaveAction()
        CurrentColumn.Action = BaseDataCleansingActionPicker1.Action
        CurrentColumn.ActionParameters = BaseDataCleansingActionPicker1.ActionParameters
        CurrentColumn.OutputAction = BaseDataCleansingActionPicker1.OutputAction

        GridView1.RefreshData()
    End Sub

    ''' <summary>
    ''' Marks the result Cancel so CloseUp rejects the editor value.
    ''' </summary>
    Private Sub cmdPopupEditCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPopupEditCancel.Click
        Try
            m_dialogResult = DialogResult.Cancel

            CancelPopupEdit()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Rejects the value for Cancel or Immediate close modes or a Cancel result; e.g. a normal
    ''' close after the popup opened without OK still has m_dialogResult Cancel from QueryPopUp, so
    ''' it is rejected.
    ''' </summary>
    Private Sub RepositoryItemPopupContainerEdit1_CloseUp(ByVal sender As System.Object, ByVal e As DevExpress.XtraEditors.Controls.CloseUpEventArgs) Handles RepositoryItemPopupContainerEdit1.CloseUp
        Try
            If m_dialogResult = DialogResult.Cancel OrElse e.CloseMode = DevExpress.XtraEditors.PopupCloseMode.Cancel OrElse e.CloseMode = DevExpress.XtraEditors.PopupCloseMode.Immediate Then
                e.AcceptValue = False
            Else
                If Not ValidateColumnEdit() Then
                    e.AcceptValue = False
                End If
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Only an OK close is validated, and a failed validation keeps the popup open.
    ''' </summary>
    Private Sub RepositoryItemPopupContainerEdit1_QueryCloseUp(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles RepositoryItemPopupContainerEdit1.QueryCloseUp
        Try
            If m_dialogResult = DialogResult.OK Then
                If Not Me.ValidateColumnEdit() Then
                    e.Cancel = True
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Shows the action enum's description instead of its raw name.
    ''' </summary>
    Private Sub RepositoryItemPopupContainerEdit1_QueryDisplayText(ByVal sender As System.Object, ByVal e As DevExpress.XtraEditors.Controls.QueryDisplayTextEventArgs) Handles RepositoryItemPopupContainerEdit1.QueryDisplayText
        Try
            If e.EditValue IsNot Nothing Then
                e.DisplayText = CommonMethods.GetEnumDescription(DirectCast(e.EditValue, [Enum]))
            End If
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Loads the selected row into the picker before the popup shows; an empty edit value cancels
    ''' opening.
    ''' </summary>
    Private Sub RepositoryItemPopupContainerEdit1_QueryPopUp(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles RepositoryItemPopupContainerEdit1.QueryPopUp
        Try
            Dim popupEdit As PopupContainerEdit = CType(sender, PopupContainerEdit)

            CurrentColumn = GetSelectedColumn()

            If popupEdit.EditValue IsNot Nothing Then
                CurrentAction = CType(popupEdit.EditValue, DataCleansingActionEnum)
            Else
                e.Cancel = True
                Return
            End If

            ' Reset so only a later OK click makes the close accepted.
            m_dialogResult = DialogResult.Cancel

            BaseDataCleansingActionPicker1.InputColumn = CurrentColumn
            BaseDataCleansingActionPicker1.Action = CurrentAction
            BaseDataCleansingActionPicker1.OutputAction = CurrentColumn.OutputAction
            BaseDataCleansingActionPicker1.BindData(CurrentColumn.ActionParameters)

        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Returns the first selected row, because the loop returns on its first pass, or Nothing when
    ''' no row is selected.
    ''' </summary>
    Private Function GetSelectedColumn() As DataCleansingTransform.DataCleansingInputColumn
        Dim rows As Int32() = GridView1.GetSelectedRows()

        For Each row As Integer In rows
            Return CType(GridView1.GetRow(row), DataCleansingTransform.DataCleansingInputColumn)
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Returns True unconditionally, so the validation branches in the close-up handlers never
    ''' reject.
    ''' </summary>
    Private Function ValidateColumnEdit() As Boolean


        Return True
    End Function

    ''' <summary>
    ''' Writes properties, reinitializes metadata, then sets DialogResult to close the form; any
    ''' failure leaves the form open with an error.
    ''' </summary>
    Private Sub Save_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Save_Button.Click
        Try
            SaveComponentProperties()

            m_designTimeInstance.ReinitializeMetaData()

            Me.DialogResult = System.Windows.Forms.DialogResult.OK

        Catch ex As System.Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Clears all custom properties on every column of input 0, then recreates the three properties
    ''' only for rows whose Action is not NoAction. With rows A, B and C where only B has an action,
    ''' A and C end with no properties, which the loader reads back as NoAction and ReplaceColumn.
    ''' </summary>
    Public Sub SaveComponentProperties()
        'create input properties
        Dim dispositionOnError As DTSRowDisposition = m_metaData.OutputCollection(1).ErrorRowDisposition

        For Each item As IDTSInputColumn100 In m_metaData.InputCollection(0).InputColumnCollection

            item.CustomPropertyCollection.RemoveAll()
        Next

        Dim columns As List(Of DataCleansingTransform.DataCleansingInputColumn) = CType(InputColumnsGrid.DataSource, List(Of DataCleansingTransform.DataCleansingInputColumn))

        For Each col As DataCleansingTransform.DataCleansingInputColumn In columns
            If col.Action <> Enums.DataCleansingActionEnum.NoAction Then
                ' LineageID links each grid row back to its metadata column.
                Dim inputColumn As IDTSInputColumn100 = m_metaData.InputCollection(0).InputColumnCollection.GetInputColumnByLineageID(col.LineageID)

                ' Start fresh.
                inputColumn.CustomPropertyCollection.RemoveAll()

                SharedMethods.CreateCustomPropertyInCollection(inputColumn.CustomPropertyCollection, "Action", "", col.Action, GetType(Enums.DataCleansingActionEnum).AssemblyQualifiedName, False, False)
                SharedMethods.CreateCustomPropertyInCollection(inputColumn.CustomPropertyCollection, "OutputAction", "", col.OutputAction, GetType(Enums.OutputActionEnum).AssemblyQualifiedName, False, False)
                ' The parameters are stored as XML, and the property is flagged as containing
                ' lineage IDs.
                SharedMethods.CreateCustomPropertyInCollection(inputColumn.CustomPropertyCollection, "ActionParameters", "", col.ConvertParametersToXml(), "", False, False).ContainsID = True
            End If
        Next

        ' Writes the combo's choice back onto the first input.
        currentInput.ErrorRowDisposition = Me.InputErrorRowDisposition
    End Sub

#End Region

#Region "Error Handling Helper Properties"

    Private ReadOnly Property currentInput() As IDTSInput100
        Get
            Return m_metaData.InputCollection(0)
        End Get
    End Property

    Private ReadOnly Property passThroughOutput() As IDTSOutput100
        Get
            Return m_metaData.OutputCollection(0)
        End Get
    End Property

    Private ReadOnly Property errorOutput() As IDTSOutput100
        Get
            Return m_metaData.OutputCollection(1)
        End Get
    End Property

    ''' <summary>
    ''' Maps combo index 1, 2 and 3 to fail, redirect and ignore, and any other index to RD_NotUsed;
    ''' the setter is the reverse, e.g. RD_RedirectRow selects index 2, and unmatched values select
    ''' index 0.
    ''' </summary>
    Private Property InputErrorRowDisposition() As DTSRowDisposition
        Get
            Select Case cmbErrorHandling.SelectedIndex
                Case 1
                    Return DTSRowDisposition.RD_FailComponent
                Case 2
                    Return DTSRowDisposition.RD_RedirectRow
                Case 3
                    Return DTSRowDisposition.RD_IgnoreFailure
                Case Else
                    Return DTSRowDisposition.RD_NotUsed
            End Select
        End Get
        Set(ByVal value As DTSRowDisposition)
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

#Region "Event Handlers"

    ''' <summary>
    ''' Closes the form when the component has no input or no input columns; skipped for the
    ''' designer constructor, where m_metaData is Nothing.
    ''' </summary>
    Private Sub BaseDataCleansingUIForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' If there is no input, display a message and close.
            If Me.m_metaData IsNot Nothing Then
                If m_metaData.InputCollection.Count = 0 OrElse m_metaData.InputCollection(0).InputColumnCollection.Count = 0 Then
                    MessageHandler.ShowMessage("You need to add an input to the data cleansing transform before you can edit the properties.", "Add Input", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                    Me.Close()
                    Return
                End If

            End If
        Catch ex As Exception
            Dim errorMessage As String = ex.Message

            MessageHandler.ShowErrorMessage(errorMessage, "Error", Nothing, False)

        End Try
    End Sub


    ''' <summary>
    ''' Copies the selected row's Action, ActionParameters and OutputAction onto other rows chosen
    ''' by the scope text; the selected row itself is skipped by LineageID.
    ''' </summary>
    Private Sub ApplyButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ApplyButton.Click
        Try
            If ApplyActionComboBox.Text = String.Empty Then
                Return
            End If

            CurrentColumn = GetSelectedColumn()

            If CurrentColumn IsNot Nothing Then
                ' Applying a NoAction row would clear actions on the matched rows, so the user
                ' confirms first.
                If CurrentColumn.Action = Enums.DataCleansingActionEnum.NoAction Then
                    If MessageBox.Show("Are you sure you want to set all columns to 'No Action'?", "Are you sure", MessageBoxButtons.YesNo) = System.Windows.Forms.DialogResult.No Then
                        Return
                    End If
                End If

                For Each col As DataCleansingTransform.DataCleansingInputColumn In DirectCast(GridView1.DataSource, IEnumerable(Of DataCleansingTransform.DataCleansingInputColumn))
                    Dim shouldUpdate As Boolean = False

                    If col.LineageID <> CurrentColumn.LineageID Then
                        ' Scope is matched by exact combo text; any other text updates no row.
                        If ApplyActionComboBox.Text = "All columns" Then
                            shouldUpdate = True
                        ElseIf ApplyActionComboBox.Text = "All columns without an action" Then
                            If col.Action = Enums.DataCleansingActionEnum.NoAction Then
                                shouldUpdate = True
                            End If
                        ElseIf ApplyActionComboBox.Text = "Columns with same datatype" Then
                            If col.DataType = CurrentColumn.DataType Then
                                shouldUpdate = True
                            End If
                        ElseIf ApplyActionComboBox.Text = "Columns with same datatype without an action" Then
                            ' e.g. with the selected row's DataType, only rows of that DataType
                            ' whose Action is NoAction are changed.
                            If col.DataType = CurrentColumn.DataType Then
                                If col.Action = Enums.DataCleansingActionEnum.NoAction Then
                                    shouldUpdate = True
                                End If
                            End If
                        End If

                        If shouldUpdate Then
                            col.Action = CurrentColumn.Action
                            col.ActionParameters = CurrentColumn.ActionParameters
                            col.OutputAction = CurrentColumn.OutputAction
                        End If
                    End If
                Next

            End If


            ' Runs even when no row is selected.
            GridView1.RefreshData()

        Catch ex As Exception
            ' Errors here appear as an information message instead of an error.
            MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        End Try
    End Sub

#End Region

End Class
