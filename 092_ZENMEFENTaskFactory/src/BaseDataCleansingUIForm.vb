' Provides a design-time editor for a data cleansing pipeline component. It reads each input
' column's "Action", "OutputAction" and "ActionParameters" custom properties from the component
' metadata into a grid of DataCleansingInputColumn rows, lets the user edit one row at a time in a
' popup action picker, and writes the settings back on save. The grid's bound list is the shared
' state. The popup handlers set CurrentColumn and CurrentAction from the selected row,
' OnSaveAction copies the picker's values into that row, and ApplyButton_Click copies them to
' other rows. The metadata constructor must run first, because it loads the grid and obtains the
' design-time component that saving relies on.
Imports DevExpress.XtraEditors
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Columns
Imports ZENMEFEN.TaskFactory.DataCleansingTransform

Partial Class BaseDataCleansingUIForm

#Region "Members"
    Private mConnections As Connections = Nothing

    ''' <summary>
    ''' Passed to the action picker during construction, together with the metadata.
    ''' </summary>
    Private mVariables As Variables = Nothing

    Private mMetaData As IDTSComponentMetaData100 = Nothing
    ''' <summary>
    ''' Obtained from mMetaData.Instantiate in the constructor; Save_Button_Click calls
    ''' ReinitializeMetaData on it after the custom properties are rewritten.
    ''' </summary>
    Private mDesignTimeComponent As CManagedComponentWrapper = Nothing
    Private mServiceProvider As IServiceProvider
    ''' <summary>
    ''' Records which popup button was pressed. QueryPopUp resets it to Cancel each time the popup
    ''' opens, so the close-up handlers treat the edit as accepted only when the OK button set it.
    ''' </summary>
    Private PopupDlgResult As DialogResult
#End Region

#Region "Properties"
    ''' <summary>
    ''' Forwards the action definition file name and enum group name to the embedded action picker.
    ''' </summary>
    Protected Sub SetActions(ByVal actionXmlFileName As String, _
                             ByVal enumGroupName As String)
        Me.BaseDataCleansingActionPicker1.SetActions(actionXmlFileName, _
                                                     enumGroupName)
    End Sub


    ''' <summary>
    ''' Current column being looked at in GUI
    ''' </summary>
    ''' <remarks></remarks>
    Public CurrentColumn As DataCleansingInputColumn

    ''' <summary>
    ''' Current action of the column being looked at in GUI
    ''' </summary>
    ''' <remarks></remarks>
    Public CurrentAction As Enums.DataCleansingActionEnum
#End Region

#Region "Constructors"
    ''' <summary>
    ''' Builds the controls only and leaves mMetaData as Nothing, so the Load handler's input check
    ''' is skipped.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub 'New

    Public Sub New(ByVal connections As Connections, ByVal variables As Variables, _
                   ByVal metaData As IDTSComponentMetaData100, ByVal serviceProvider As IServiceProvider)
        MyBase.New()

        ' The loading indicator stays visible until HideLoading at the end; both Try blocks catch
        ' their exceptions, so it is always hidden.
        Me.ShowLoading("DevExpress.XtraGrid", "")
        ' Skin setup failures are swallowed so the form still opens with default appearance.
        Try
            'XtraGrid missing default skin
            DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Black"
            DevExpress.Skins.SkinManager.EnableFormSkins()
            DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()
        Catch e As Exception
        End Try

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        Try
            mConnections = connections
            mVariables = variables
            mMetaData = metaData
            mServiceProvider = serviceProvider

            ' Creates the design-time wrapper used later to reinitialize the component's metadata
            ' after saving.
            mDesignTimeComponent = mMetaData.Instantiate

            LoadInputColumnGrid()
            ' Maps the first input's current ErrorRowDisposition onto the error handling combo box
            ' index.
            ErrorHandlingOption = DataCleansingInput.ErrorRowDisposition

            'Default edit control
            Me.BaseDataCleansingActionPicker1.InitializeMembers(mMetaData, mVariables)

            ' Preselects the first apply-scope entry so ApplyButton_Click does not see empty text
            ' by default.
            Me.ApplyActionComboBox.SelectedIndex = 0
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
        End Try

        Me.HideLoading()
    End Sub
#End Region

    ''' <summary>
    ''' Builds one grid row per column of input 0, reading the three custom properties that
    ''' SaveComponentProperties writes.
    ''' </summary>
    Private Sub LoadInputColumnGrid()
        Dim DataCleansingInput As IDTSInput100 = mMetaData.InputCollection(0)
        Dim DataCleansingInputColumns As New List(Of DataCleansingInputColumn)
        Dim parameterXml As String = ""
        Dim inputCol As DataCleansingInputColumn

        For Each vDataCleansingInputColumn As IDTSInputColumn100 In DataCleansingInput.InputColumnCollection
            ' PHASE is the default when a column has no "Action" property. Columns never given an
            ' action, or reset to PHASE on save, therefore load as having no action.
            Dim action As Enums.DataCleansingActionEnum = Enums.DataCleansingActionEnum.PHASE

            Try
                action = vDataCleansingInputColumn.CustomPropertyCollection("Action").Value

            Catch
                action = Enums.DataCleansingActionEnum.PHASE
            End Try

            ' Defaults to NewColumn when the "OutputAction" property is missing or cannot be read.
            Dim outputAction As Enums.OutputActionEnum = Enums.OutputActionEnum.NewColumn

            Try
                outputAction = vDataCleansingInputColumn.CustomPropertyCollection("OutputAction").Value

            Catch
                outputAction = Enums.OutputActionEnum.NewColumn
            End Try

            Try
                ' Cleared for each column so that a failed read does not reuse the previous
                ' column's parameter XML.
                parameterXml = String.Empty

                parameterXml = CType(vDataCleansingInputColumn.CustomPropertyCollection("ActionParameters").Value, String)
            Catch
            End Try


            inputCol = New DataCleansingInputColumn

            With inputCol

                .Name = vDataCleansingInputColumn.Name
                .Action = action
                .OutputAction = outputAction

                .LineageID = vDataCleansingInputColumn.LineageID
                .CodePage = vDataCleansingInputColumn.CodePage
                .DataType = vDataCleansingInputColumn.DataType
                .Length = vDataCleansingInputColumn.Length


                Try
                    ' Parameters are parsed only when XML exists. A parse error is reported, but
                    ' the column is still added with its action and output action.
                    If Not String.IsNullOrEmpty(parameterXml) Then
                        .LoadParametersFromXml(parameterXml)
                    End If
                Catch ex As Exception
                    MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
                End Try

            End With

            DataCleansingInputColumns.Add(inputCol)
        Next

        ' This list object is the grid's data source; SaveComponentProperties and
        ' ApplyButton_Click cast it back and read the edited rows from it.
        Me.InputColumnsGrid.DataSource = DataCleansingInputColumns
    End Sub

    ''' <summary>
    ''' OwnerEdit is Nothing when no popup is open, in which case nothing happens.
    ''' </summary>
    Private Sub CancelPopup()
        If Me.PopupContainerControl1.OwnerEdit IsNot Nothing Then
            Me.PopupContainerControl1.OwnerEdit.CancelPopup()
        End If
    End Sub

    Private Sub ClosePopup()
        If Me.PopupContainerControl1.OwnerEdit IsNot Nothing Then
            Me.PopupContainerControl1.OwnerEdit.ClosePopup()
        End If
    End Sub

    ''' <summary>
    ''' PopupDlgResult must be set to OK before ClosePopup, because QueryCloseUp and CloseUp read it
    ''' while the popup closes. The picker values are saved into the row first.
    ''' </summary>
    Private Sub cmdPopupEditOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdPopupEditOK.Click
        Try
            PopupDlgResult = Windows.Forms.DialogResult.OK
            Call OnSaveAction()
            Call ClosePopup()
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the picker's action, parameters and output action into the row object bound to the
    ''' grid, then refreshes the view so the cell text updates.
    ''' </summary>
    Public Sub OnSaveAction()
        CurrentColumn.Action = BaseDataCleansingActionPicker1.Action
        CurrentColumn.ActionParameters = BaseDataCleansingActionPicker1.ActionParameters
        CurrentColumn.OutputAction = BaseDataCleansingActionPicker1.OutputAction

        GridView1.RefreshData()
    End Sub

    Private Sub cmdPopupEditCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdPopupEditCancel.Click
        Try
            PopupDlgResult = Windows.Forms.DialogResult.Cancel
            Call CancelPopup()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Rejects the new cell value when Cancel was pressed or the close mode is Cancel or Immediate;
    ''' otherwise the value stands unless validation fails.
    ''' </summary>
    Private Sub RepositoryItemPopupContainerEdit1_CloseUp(ByVal sender As Object, ByVal e As CloseUpEventArgs) Handles RepositoryItemPopupContainerEdit1.CloseUp
        Try
            If PopupDlgResult = Windows.Forms.DialogResult.Cancel OrElse _
               e.CloseMode = PopupCloseMode.Cancel OrElse e.CloseMode = PopupCloseMode.Immediate Then
                e.AcceptValue = False
            Else
                If Not Me.ValidateValuePopupEdit() Then
                    e.AcceptValue = False
                End If
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Blocks the popup from closing only when OK was pressed and validation fails.
    ''' </summary>
    Private Sub RepositoryItemPopupContainerEdit1_QueryCloseUp(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles RepositoryItemPopupContainerEdit1.QueryCloseUp
        Try
            If PopupDlgResult = Windows.Forms.DialogResult.OK AndAlso _
               Not Me.ValidateValuePopupEdit() Then
                e.Cancel = True
            End If
        Catch
        End Try
    End Sub


    ''' <summary>
    ''' Shows the enum's description instead of its member name in the action cell.
    ''' </summary>
    Private Sub RepositoryItemPopupContainerEdit1_QueryDisplayText(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.QueryDisplayTextEventArgs) Handles RepositoryItemPopupContainerEdit1.QueryDisplayText
        Try
            If e.EditValue IsNot Nothing Then
                e.DisplayText = CommonMethods.GetEnumDescription(CType(e.EditValue, [Enum]))
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Runs before the popup opens and loads the picker from the selected row. If the cell has no
    ''' action value, the popup is cancelled.
    ''' </summary>
    Private Sub RepositoryItemPopupContainerEdit1_QueryPopUp(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles RepositoryItemPopupContainerEdit1.QueryPopUp
        Try
            Dim edit As PopupContainerEdit = CType(sender, PopupContainerEdit)
            CurrentColumn = Me.GetSelectedColumn()

            If edit.EditValue IsNot Nothing Then
                CurrentAction = CType(edit.EditValue, Enums.DataCleansingActionEnum)
            Else
                e.Cancel = True
                Return
            End If

            ' Starts each popup session as cancelled, so closing it any way other than the OK
            ' button does not accept the edit.
            PopupDlgResult = Windows.Forms.DialogResult.Cancel

            BaseDataCleansingActionPicker1.InputColumn = CurrentColumn
            BaseDataCleansingActionPicker1.Action = CurrentAction
            BaseDataCleansingActionPicker1.OutputAction = CurrentColumn.OutputAction
            BaseDataCleansingActionPicker1.BindData(CurrentColumn.ActionParameters)
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Returns the row object for the first handle in the selection array, or Nothing when no row
    ''' is selected.
    ''' </summary>
    Private Function GetSelectedColumn() As DataCleansingInputColumn
        Dim selectedRows As Integer() = Me.GridView1.GetSelectedRows()
        Dim result As DataCleansingInputColumn = Nothing

        For Each rowHandle As Integer In selectedRows
            result = CType(Me.GridView1.GetRow(rowHandle), DataCleansingInputColumn)
            Exit For
        Next

        Return result
    End Function

#Region "Private Methods"
    Private Function ValidateValuePopupEdit() As Boolean

        Return True

    End Function
#End Region


    ''' <summary>
    ''' Writes the properties, reinitializes the component metadata, then sets DialogResult to OK to
    ''' close the dialog. On an exception the error is shown and the form stays open.
    ''' </summary>
    Private Sub Save_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Save_Button.Click
        Try
            'Save in metadata
            SaveComponentProperties()

            mDesignTimeComponent.ReinitializeMetaData()
            Me.DialogResult = Windows.Forms.DialogResult.OK

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds every input column's custom properties from the grid rows and stores the chosen
    ''' error disposition on input 0.
    ''' </summary>
    Sub SaveComponentProperties()
        'Save indicies to component metadata
        Dim currentErrorHandlingOption As DTSRowDisposition = Me.mMetaData.OutputCollection(1).ErrorRowDisposition

        ' Clearing every column first means a column set back to PHASE keeps no properties.
        ' LoadInputColumnGrid then reads it back as PHASE through its defaults.
        For Each ocol As IDTSInputColumn100 In mMetaData.InputCollection(0).InputColumnCollection
            ocol.CustomPropertyCollection.RemoveAll()
        Next

        Dim dataCleansingInputColumns As List(Of DataCleansingInputColumn) = Nothing

        dataCleansingInputColumns = CType(Me.InputColumnsGrid.DataSource, List(Of DataCleansingInputColumn))

        For Each column As DataCleansingInputColumn In dataCleansingInputColumns
            If column.Action <> Enums.DataCleansingActionEnum.PHASE Then
                ' Grid rows are matched to metadata columns by LineageID, which was copied into
                ' each row when the grid was loaded.
                With mMetaData.InputCollection(0).InputColumnCollection.GetInputColumnByLineageID(column.LineageID)
                    .CustomPropertyCollection.RemoveAll()
                    SharedMethods.CreateCustomPropertyInCollection(.CustomPropertyCollection, "Action", "", column.Action, GetType(Enums.DataCleansingActionEnum).AssemblyQualifiedName, False, False)
                    SharedMethods.CreateCustomPropertyInCollection(.CustomPropertyCollection, "OutputAction", "", column.OutputAction, GetType(Enums.OutputActionEnum).AssemblyQualifiedName, False, False)

                    ' Parameters are stored as the XML string that LoadParametersFromXml parses
                    ' when the form is opened again.
                    SharedMethods.CreateCustomPropertyInCollection(.CustomPropertyCollection, "ActionParameters", "", column.ConvertParametersToXml, "", False, False)
                End With
            End If
        Next

        ' Uses the ErrorHandlingOption property, which converts the combo box index back into a
        ' DTSRowDisposition.
        DataCleansingInput.ErrorRowDisposition = ErrorHandlingOption
    End Sub

#Region "- Settings -"

    ''' <summary>
    ''' Both the grid loading and the save logic work only with the first input.
    ''' </summary>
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
    ''' The second output, at index 1 of the output collection.
    ''' </summary>
    Private ReadOnly Property ErrorOutput() As IDTSOutput100

        Get
            Return mMetaData.OutputCollection(1)
        End Get

    End Property

    ''' <summary>
    ''' Maps the error handling combo box to a row disposition: index 0 is NotUsed, 1 is
    ''' FailComponent, 2 is RedirectRow and 3 is IgnoreFailure. Any other index falls back to
    ''' NotUsed. For example, RD_RedirectRow sets index 2, which reads back as RD_RedirectRow.
    ''' </summary>
    Private Property ErrorHandlingOption() As DTSRowDisposition
        Get
            Select Case Me.cmbErrorHandling.SelectedIndex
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
        Set(ByVal Value As DTSRowDisposition)
            Select Case Value
                Case DTSRowDisposition.RD_FailComponent
                    Me.cmbErrorHandling.SelectedIndex = 1
                Case DTSRowDisposition.RD_RedirectRow
                    Me.cmbErrorHandling.SelectedIndex = 2
                Case DTSRowDisposition.RD_IgnoreFailure
                    Me.cmbErrorHandling.SelectedIndex = 3
                Case Else
                    Me.cmbErrorHandling.SelectedIndex = 0
            End Select
        End Set
    End Property

#End Region


    'we need to verify that this task has input data available


    Private Sub BaseDataCleansingUIForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        Try
            ' mMetaData is Nothing only when the parameterless constructor was used.
            If Not mMetaData Is Nothing Then
                ' With no input, or an input without columns, there is nothing to edit, so the
                ' user is told and the form closes.
                If mMetaData.InputCollection.Count = 0 OrElse mMetaData.InputCollection(0).InputColumnCollection.Count = 0 Then
                    MessageHandler.ShowMessage("You need to add an input to the data cleansing transform before you can edit the properties.", _
                                               "Add Input", _
                                               MessageBoxButtons.OK, _
                                               MessageBoxIcon.Information, _
                                               Nothing)
                    Me.Close()
                End If
            End If

        Catch ex As Exception

            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try


    End Sub


    ''' <summary>
    ''' Copies the selected row's action, parameters and output action to other rows, according to
    ''' the scope chosen in ApplyActionComboBox.
    ''' </summary>
    Private Sub ApplyButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ApplyButton.Click
        Try


            ' With no scope text, nothing is applied and the grid is not refreshed.
            If Me.ApplyActionComboBox.Text = String.Empty Then
                Return
            End If

            CurrentColumn = Me.GetSelectedColumn()

            If CurrentColumn IsNot Nothing Then
                If CurrentColumn.Action = Enums.DataCleansingActionEnum.PHASE Then
                    ' Applying PHASE clears actions on the target rows, so the user must confirm
                    ' first.
                    If MessageBox.Show("Are you sure you want to set all columns to 'No Action'?", "Are you sure", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.No Then
                        Return
                    End If
                End If

                For Each column As DataCleansingInputColumn In CType(Me.GridView1.DataSource, IEnumerable(Of DataCleansingInputColumn))
                    Dim setAction As Boolean = False

                    ' The source row itself is skipped. For example, with "Columns with same
                    ' datatype without an action", only other rows of the same DataType whose
                    ' Action is still PHASE are changed. Text that matches no branch changes no
                    ' row.
                    If column.LineageID <> Me.CurrentColumn.LineageID Then
                        If Me.ApplyActionComboBox.Text = "All columns" Then
                            setAction = True
                        ElseIf Me.ApplyActionComboBox.Text = "All columns without an action" Then
                            If column.Action = DataCleansingTransform.Enums.DataCleansingActionEnum.PHASE Then
                                setAction = True
                            End If
                        ElseIf Me.ApplyActionComboBox.Text = "Columns with same datatype" Then
                            If column.DataType = Me.CurrentColumn.DataType Then
                                setAction = True
                            End If
                        ElseIf Me.ApplyActionComboBox.Text = "Columns with same datatype without an action" Then
                            If column.DataType = Me.CurrentColumn.DataType AndAlso column.Action = DataCleansingTransform.Enums.DataCleansingActionEnum.PHASE Then
                                setAction = True
                            End If
                        End If

                        If setAction Then
                            column.Action = Me.CurrentColumn.Action
                            column.ActionParameters = Me.CurrentColumn.ActionParameters
                            column.OutputAction = Me.CurrentColumn.OutputAction
                        End If
                    End If
                Next
            End If
            ' Refreshes the grid so changed rows show their new action text. This also runs when
            ' no row was selected.
            Me.GridView1.RefreshData()
        Catch ex As Exception
            ' Errors here are shown as an information message rather than through
            ' ShowErrorMessage.
            MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        End Try

    End Sub
End Class
