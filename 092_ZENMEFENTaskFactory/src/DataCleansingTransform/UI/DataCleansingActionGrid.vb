' A grid editor pairs input columns of an SSIS component with a cleansing action and its
' parameters. LoadGrid binds the caller's list of DataCleansingInputColumn to the grid and fills a
' lookup with the columns of the component's first input. The list is shared by reference and is
' handed back through ReplaceColumns. Picking a column in the Name lookup either appends a new
' entry or overwrites the selected one, and while that editor is open other rows' columns are
' filtered out. The action cell opens a popup hosting DataCleansingActionPicker1: QueryPopUp loads
' it, and the OK button writes its result back to CurrentColumn.
Imports System.ComponentModel
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime
Imports System.Collections.Generic
Imports ZENMEFEN.TaskFactory.CommonMethods
Imports ZENMEFEN.TaskFactory.Enums
Imports System.Data
Namespace DataCleansingTransform.UI


Public Class DataCleansingActionGrid
    ''' <summary>
    ''' First input of the component, set in LoadGrid; the lookup fill and every lineage lookup read
    ''' from it, so LoadGrid must run before any editing.
    ''' </summary>
    Dim mInput As IDTSInput100
    ''' <summary>
    ''' The same list instance passed to LoadGrid, so added and edited entries land directly in the
    ''' caller's list.
    ''' </summary>
    Dim mDataCleansingInputColumns As List(Of DataCleansingInputColumn)
    Dim mComponentMetadata As IDTSComponentMetaData100
    Dim mVariables As Variables

    ''' <summary>
    ''' Reset to Cancel each time the popup opens and set to OK only by the OK button; the close-up
    ''' handlers use it to decide whether the popup's value is kept.
    ''' </summary>
    Private PopupDlgResult As DialogResult
    Public CurrentColumn As DataCleansingInputColumn
    Public CurrentAction As DataCleansingActionEnum
    Dim gridDataTable As DataTable
    Dim lookupDataTable As DataTable
    ''' <summary>
    ''' Built fresh in ShownEditor for each Name editing session and disposed in HiddenEditor.
    ''' </summary>
    Dim filteredDataView As DataView


    Public ReadOnly Property ReplaceColumns() As List(Of DataCleansingInputColumn)
        Get
            Return mDataCleansingInputColumns
        End Get
    End Property

    Public Sub LoadGrid(ByVal pDataCleansingInputColumns As List(Of DataCleansingInputColumn), ByVal pComponentMetadata As IDTSComponentMetaData100, ByVal pVariables As Variables)
        mDataCleansingInputColumns = pDataCleansingInputColumns
        ' mInput must be assigned before LoadInputColumnList, which iterates its columns.
        mInput = pComponentMetadata.InputCollection(0)
        InitializeMembers(pComponentMetadata, pVariables)
        LoadInputColumnList()
        ' The grid binds to the caller's list itself, so cell edits change the caller's objects.
        GridControl1.DataSource = pDataCleansingInputColumns
    End Sub

    Public Sub InitializeMembers(ByVal pComponentMetadata As IDTSComponentMetaData100, ByVal pVariables As Variables)
        mComponentMetadata = pComponentMetadata
        mVariables = pVariables
        ' Forwarded so the picker works against the same component metadata and variables as this
        ' grid.
        DataCleansingActionPicker1.InitializeMembers(pComponentMetadata, pVariables)
    End Sub

    ''' <summary>
    ''' Builds one lookup row per input column; ColumnName is the value stored in the cell,
    ''' DisplayText is shown, and LineageID is hidden but read elsewhere. For example, a column
    ''' "City" gives the row ("City", "Replace 'City'", its lineage ID).
    ''' </summary>
    Private Sub LoadInputColumnList()
        Dim LookUpColumnName As RepositoryItemLookUpEdit = RepositoryItemLookupInputColumns

        With LookUpColumnName
            .ShowHeader = False
            .ShowFooter = False
            .Columns.Add(New LookUpColumnInfo("ColumnName"))
            .Columns.Add(New LookUpColumnInfo("DisplayText"))
            .Columns.Add(New LookUpColumnInfo("LineageID"))
            .Columns(0).Visible = False
            ' The hidden LineageID is reached by position 2 in EditValueChanged, so the order of
            ' these three Adds must be kept.
            .Columns(2).Visible = False
            .Columns(1).Caption = "Select Column"

            lookupDataTable = New DataTable()
            lookupDataTable.Columns.Add("ColumnName", GetType(String))
            lookupDataTable.Columns.Add("DisplayText", GetType(String))
            lookupDataTable.Columns.Add("LineageID", GetType(Int32))

            Dim icolumn As IDTSInputColumn100
            For Each icolumn In mInput.InputColumnCollection
                lookupDataTable.Rows.Add(CType(icolumn.Name, Object), _
                                         CType("Replace '" + icolumn.Name + "'", Object), _
                                        CType(icolumn.LineageID, Object))
            Next

            ' This unfiltered view is the default source; ShownEditor swaps in a filtered view for
            ' the active editor.
            .DataSource = lookupDataTable.DefaultView
            .ValueMember = "ColumnName"
            .DisplayMember = "DisplayText"
            .Columns("ColumnName").Visible = False

        End With
    End Sub

    Private Sub CancelPopup()
        ' OwnerEdit is Nothing when no editor currently shows the popup, so the call is skipped
        ' then.
        If PopupContainerControl1.OwnerEdit IsNot Nothing Then
            PopupContainerControl1.OwnerEdit.CancelPopup()
        End If
    End Sub

    Private Sub ClosePopup()
        If PopupContainerControl1.OwnerEdit IsNot Nothing Then
            PopupContainerControl1.OwnerEdit.ClosePopup()
        End If
    End Sub

    ''' <summary>
    ''' The result is set to OK before saving and closing so the close-up handlers accept the value;
    ''' if OnSaveAction throws, ClosePopup is skipped and the popup stays open.
    ''' </summary>
    Private Sub cmdPopupEditOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdPopupEditOK.Click
        Try
            PopupDlgResult = DialogResult.OK
            OnSaveAction()
            ClosePopup()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Copies the picker's action and parameters into the row captured by QueryPopUp; RefreshData
    ''' is needed because a List(Of T) raises no change notifications for the grid.
    ''' </summary>
    Public Sub OnSaveAction()
        CurrentColumn.Action = DataCleansingActionPicker1.Action
        CurrentColumn.ActionParameters = DataCleansingActionPicker1.ActionParameters
        GridView1.RefreshData()
    End Sub

    Private Sub cmdPopupEditCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdPopupEditCancel.Click
        Try
            PopupDlgResult = DialogResult.Cancel
            CancelPopup()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub RepositoryItemPopupContainerEdit1_CloseUp(ByVal sender As Object, ByVal e As CloseUpEventArgs) Handles RepositoryItemPopupContainerEdit1.CloseUp
        Try
            ' Any cancel path discards the value: the Cancel button, or a close mode of Immediate
            ' or Cancel.
            If PopupDlgResult = DialogResult.Cancel OrElse e.CloseMode = PopupCloseMode.Immediate OrElse e.CloseMode = PopupCloseMode.Cancel Then
                e.AcceptValue = False
            Else
                If Not ValidateValuePopupEdit() Then
                    e.AcceptValue = False
                End If
            End If
        Catch ex As Exception
            'Do nothing
        End Try
    End Sub

    ''' <summary>
    ''' Validation runs only after OK; a failed check sets e.Cancel and keeps the popup open.
    ''' </summary>
    Private Sub RepositoryItemPopupContainerEdit1_QueryCloseUp(ByVal sender As Object, ByVal e As CancelEventArgs) Handles RepositoryItemPopupContainerEdit1.QueryCloseUp
        Try
            If PopupDlgResult = DialogResult.OK Then
                If Not ValidateValuePopupEdit() Then
                    e.Cancel = True
                End If
            End If
        Catch ex As Exception
            'Do nothing
        End Try
    End Sub

    Private Sub RepositoryItemPopupContainerEdit1_QueryDisplayText(ByVal sender As Object, ByVal e As QueryDisplayTextEventArgs) Handles RepositoryItemPopupContainerEdit1.QueryDisplayText
        Try
            If e.EditValue IsNot Nothing Then
                ' The cell holds an enum value and shows its description text; a Nothing value
                ' keeps the default text.
                e.DisplayText = GetEnumDescription(CType(e.EditValue, [Enum]))
            End If
        Catch ex As Exception
            'Do nothing
        End Try
    End Sub


    ''' <summary>
    ''' Captures the selected row and its current action, then loads both plus the row's parameters
    ''' into the picker. An empty cell cancels the popup entirely.
    ''' </summary>
    Private Sub RepositoryItemPopupContainerEdit1_QueryPopUp(ByVal sender As Object, ByVal e As CancelEventArgs) Handles RepositoryItemPopupContainerEdit1.QueryPopUp
        Try
            Dim ownerPopupEdit As PopupContainerEdit = CType(sender, PopupContainerEdit)

            CurrentColumn = GetSelectedColumn()
            If Not ownerPopupEdit.EditValue Is Nothing Then
                CurrentAction = CType(ownerPopupEdit.EditValue, DataCleansingActionEnum)
            Else
                e.Cancel = True
                Exit Sub
            End If

            ' Starts as Cancel so that closing by any route other than OK discards the picker's
            ' changes.
            PopupDlgResult = DialogResult.Cancel

            DataCleansingActionPicker1.InputColumn = CurrentColumn
            DataCleansingActionPicker1.Action = CurrentAction
            DataCleansingActionPicker1.BindData(CurrentColumn.ActionParameters)
        Catch ex As Exception
            'Do nothing
        End Try

    End Sub

    ''' <summary>
    ''' Returns the first selected row's object, or Nothing when no row is selected;
    ''' EditValueChanged treats Nothing as a request for a new entry.
    ''' </summary>
    Private Function GetSelectedColumn() As DataCleansingInputColumn
        For Each iRowHandle As Integer In GridView1.GetSelectedRows()
            Return CType(GridView1.GetRow(iRowHandle), DataCleansingInputColumn)
        Next
        Return Nothing
    End Function

    Private Function ValidateValuePopupEdit() As Boolean
        Return True
    End Function

    Private Sub RepositoryItemButtonEdit1_ButtonClick(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles RepositoryItemButtonEdit1.ButtonClick
        Try

            ' Deletes only the first selected row; Exit For stops after one.
            For Each iRowHandle As Integer In GridView1.GetSelectedRows()
                GridView1.DeleteRow(iRowHandle)
                Exit For
            Next

        Catch ex As Exception
            'do nothing
        End Try

    End Sub

    Private Sub RepositoryItemInputColumns_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RepositoryItemLookupInputColumns.EditValueChanged
        Try

            Dim senderLookUpEdit As LookUpEdit = CType(sender, LookUpEdit)
            ' Reads the hidden LineageID (position 2) of the chosen lookup row and resolves it to
            ' the real input column.
            Dim lineageId As Integer = CInt(senderLookUpEdit.GetColumnValue(senderLookUpEdit.Properties.Columns(2)))

            Dim curIDTSInputColumn100 As IDTSInputColumn100 = mInput.InputColumnCollection.GetInputColumnByLineageID(lineageId)


            CurrentColumn = GetSelectedColumn()

            ' With no selected row a new entry is appended with the Default action; otherwise the
            ' selected entry's column metadata is overwritten while its action and parameters are
            ' kept.
            If CurrentColumn Is Nothing Then
                Dim myDataCleansingInputColumn As DataCleansingInputColumn = New DataCleansingInputColumn()
                myDataCleansingInputColumn.Action = DataCleansingActionEnum.Default
                myDataCleansingInputColumn.CodePage = curIDTSInputColumn100.CodePage
                myDataCleansingInputColumn.DataType = curIDTSInputColumn100.DataType
                myDataCleansingInputColumn.Length = curIDTSInputColumn100.Length
                myDataCleansingInputColumn.LineageID = curIDTSInputColumn100.LineageID
                myDataCleansingInputColumn.Name = curIDTSInputColumn100.Name
                myDataCleansingInputColumn.Precision = curIDTSInputColumn100.Precision
                myDataCleansingInputColumn.Scale = curIDTSInputColumn100.Scale

                mDataCleansingInputColumns.Add(myDataCleansingInputColumn)


                Dim selectedRow As Integer = GridView1.FocusedRowHandle
                GridView1.RefreshData()
                ' Moves the focused row by Count - 1 rows relative to where it is; with three
                ' entries focus moves two rows down.
                GridView1.MoveBy(mDataCleansingInputColumns.Count - 1)
            Else

                CurrentColumn.LineageID = curIDTSInputColumn100.LineageID
                CurrentColumn.Name = curIDTSInputColumn100.Name
                CurrentColumn.Length = curIDTSInputColumn100.Length
                CurrentColumn.Scale = curIDTSInputColumn100.Scale
                CurrentColumn.Precision = curIDTSInputColumn100.Precision
                CurrentColumn.CodePage = curIDTSInputColumn100.CodePage
                CurrentColumn.DataType = curIDTSInputColumn100.DataType

            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' For the Name column, hides columns already used by other entries so a column cannot be
    ''' picked twice, while the current row's own column stays available. For example, with entries
    ''' for lineage 10 and 12 and the current row on 12, the filter is "LineageID NOT IN( 10 )".
    ''' </summary>
    Private Sub gridView_ShownEditor(ByVal sender As Object, ByVal e As EventArgs) Handles GridView1.ShownEditor

        Try

            CurrentColumn = GetSelectedColumn()

            'retrieve the lookup edit
            Dim senderView = CType(sender, GridView)
            Dim activeLookUpEdit = TryCast(senderView.ActiveEditor, LookUpEdit)

            If CType(senderView, ColumnView).FocusedColumn.FieldName = "Name" Then

                If activeLookUpEdit IsNot Nothing Then

                    'filter the lookup data source to exclude all selected options
                    'except for the selected column's existing mapping
                    Dim usedLineageID As New List(Of String)

                    For Each myDataCleansingInputColumn As DataCleansingInputColumn In mDataCleansingInputColumns
                        Dim lineageId As Object = myDataCleansingInputColumn.LineageID
                        ' LineageID is boxed into Object here, so it is tested for Nothing and
                        ' DBNull before being used in the filter.
                        If lineageId IsNot Nothing Then
                            If lineageId IsNot DBNull.Value Then
                                If CurrentColumn Is Nothing OrElse myDataCleansingInputColumn.LineageID <> CurrentColumn.LineageID Then
                                    usedLineageID.Add(lineageId.ToString())
                                End If
                            End If
                        End If


                    Next

                    filteredDataView = New DataView(lookupDataTable)
                    activeLookUpEdit.Properties.DataSource = filteredDataView

                    ' No filter is set when there are no other entries, so every column stays
                    ' listed.
                    If usedLineageID.Count > 0 Then

                        filteredDataView.RowFilter = String.Format("LineageID NOT IN( {0} )", String.Join(",", usedLineageID.ToArray()))
                    End If

                End If
            End If
        Catch ex As Exception
        End Try


    End Sub

    ''' <summary>
    ''' Disposes the per-session view so the next ShownEditor builds a fresh one from the current
    ''' entries.
    ''' </summary>
    Private Sub gridView_HiddenEditor(ByVal sender As Object, ByVal e As EventArgs) Handles GridView1.HiddenEditor
        Try
            If filteredDataView IsNot Nothing Then
                filteredDataView.Dispose()
                filteredDataView = Nothing
            End If

        Catch ex As Exception
        End Try
    End Sub
End Class
End Namespace
