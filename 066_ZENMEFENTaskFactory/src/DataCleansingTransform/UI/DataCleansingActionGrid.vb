' Edits the list of columns that a data cleansing transform should act on, drawn from the first
' input of an SSIS component. LoadGrid must run first: it keeps the caller's list, caches input 0,
' hands the metadata to the action picker, fills the column lookup and binds the grid. A lookup
' editor assigns an input column to each row, and while it is open the rows already taken by other
' rows are filtered out. A popup editor hosts the action picker: opening it loads the row's action
' and parameters, OK writes them back, and any other close discards them. The shared _dialogResult
' field tells the close handlers which button ended the popup.
Imports ZENMEFEN.TaskFactory.Enums
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Grid
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper
Imports System.ComponentModel

Namespace DataCleansingTransform.UI

Public Class DataCleansingActionGrid

#Region "Member variables"

    ''' <summary>
    ''' Set by LoadGrid. LoadRepositoryItems and the lookup's EditValueChanged handler both read its
    ''' column collection.
    ''' </summary>
    Private cacheInput As IDTSInput100
    ''' <summary>
    ''' This is the same list object that is bound to the grid, so rows added here also appear in
    ''' the caller's list.
    ''' </summary>
    Private _replaceColumns As List(Of DataCleansingInputColumn)
    Private _componentMetaData As IDTSComponentMetaData100
    Private _variables As Microsoft.SqlServer.Dts.Runtime.Variables
    ''' <summary>
    ''' Reset to Cancel each time the popup opens and set to OK only by the OK button. The CloseUp
    ''' and QueryCloseUp handlers read it.
    ''' </summary>
    Private _dialogResult As DialogResult
    ''' <summary>
    ''' The grid row that was selected when an editor opened or a value changed. OnSaveAction writes
    ''' into it.
    ''' </summary>
    Public CurrentColumn As DataCleansingInputColumn
    Public CurrentAction As DataCleansingActionEnum

#End Region

#Region "Public properies"

    Public ReadOnly Property ReplaceColumns() As List(Of DataCleansingInputColumn)
        Get
            Return _replaceColumns
        End Get
    End Property

#End Region

#Region "Public methods"

#Region "LoadGrid"

    ''' <summary>
    ''' The order matters: cacheInput must be set before LoadRepositoryItems enumerates its columns,
    ''' and the grid is bound last, once the lookup is ready.
    ''' </summary>
    Public Sub LoadGrid(ByVal pDataCleansingInputColumns As List(Of DataCleansingInputColumn), _
                        ByVal pComponentMetadata As IDTSComponentMetaData100, ByVal pVariables As Microsoft.SqlServer.Dts.Runtime.Variables)

        Me._replaceColumns = pDataCleansingInputColumns

        ' Only the first input is used. A component with no inputs makes this line fail.
        Me.cacheInput = pComponentMetadata.InputCollection(0)

        Me.InitializeMembers(pComponentMetadata, pVariables)

        Me.LoadRepositoryItems()
        Me.GridControl1.DataSource = pDataCleansingInputColumns

    End Sub

#End Region

#Region "InitializedMembers"

    Public Sub InitializeMembers(ByVal pComponentMetadata As IDTSComponentMetaData100, ByVal pVariables As Microsoft.SqlServer.Dts.Runtime.Variables)

        Me._componentMetaData = pComponentMetadata
        Me._variables = pVariables
        Me.DataCleansingActionPicker1.InitializeMembers(pComponentMetadata, pVariables)

    End Sub

#End Region

#End Region

#Region "Private methods"

#Region "LoadRepositoryItems"

    ''' <summary>
    ''' Builds one lookup row per input column. A column named City becomes ("City", "Replace
    ''' 'City'", its LineageID). The cell stores ColumnName and shows DisplayText, while LineageID
    ''' stays hidden.
    ''' </summary>
    Private Sub LoadRepositoryItems()

        With Me.RepositoryItemLookupInputColumns

            .ShowHeader = False
            .ShowFooter = False

            .Columns.Add(New LookUpColumnInfo("ColumnName"))
            .Columns.Add(New LookUpColumnInfo("DisplayText"))
            .Columns.Add(New LookUpColumnInfo("LineageID"))

            ' The positions are fixed by the Add order above. EditValueChanged reads LineageID
            ' through index 2.
            .Columns(0).Visible = False
            .Columns(2).Visible = False
            .Columns(1).Caption = "Select Column"

            Me.CacheColumns = New DataTable()

            Me.CacheColumns.Columns.Add("ColumnName", GetType(String))
            Me.CacheColumns.Columns.Add("DisplayText", GetType(String))
            Me.CacheColumns.Columns.Add("LineageID", GetType(Integer))

            For Each column As IDTSInputColumn100 In Me.cacheInput.InputColumnCollection
                Dim row As DataRow = Me.CacheColumns.Rows.Add(column.Name, "Replace '" & column.Name & "'", column.LineageID)
            Next

            ' This unfiltered view is replaced by a filtered one each time ShownEditor opens the
            ' lookup.
            .DataSource = Me.CacheColumns.DefaultView
            .ValueMember = "ColumnName"
            .DisplayMember = "DisplayText"
            .Columns("ColumnName").Visible = False

        End With

    End Sub

#End Region

#Region "Popup Handlers"

#Region "Member Functions"

    ''' <summary>
    ''' Used on the Cancel path, so the popup closes without accepting its value.
    ''' </summary>
    Private Sub HidePopupContainer()

        If Not Me.PopupContainerControl1.OwnerEdit Is Nothing Then

            Me.PopupContainerControl1.OwnerEdit.CancelPopup()

        End If

    End Sub

    Private Sub ClosePopupContainer()

        If Not Me.PopupContainerControl1.OwnerEdit Is Nothing Then

            Me.PopupContainerControl1.OwnerEdit.ClosePopup()

        End If

    End Sub

#End Region

#Region "Event Handlers"

    ''' <summary>
    ''' _dialogResult is set to OK before the popup closes so that the close handlers accept the
    ''' value. If OnSaveAction throws, the exception is swallowed and the close step is skipped, so
    ''' the popup stays open.
    ''' </summary>
    Private Sub cmdPopupEditOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPopupEditOK.Click

        Try

            Me._dialogResult = Windows.Forms.DialogResult.OK

            Me.OnSaveAction()

            Me.ClosePopupContainer()

        Catch ex As Exception

        End Try

    End Sub

#Region "OnSaveAction"

    ''' <summary>
    ''' Copies the picker's action and parameters into CurrentColumn, which QueryPopUp set.
    ''' RefreshData makes the grid redraw the changed cell.
    ''' </summary>
    Public Sub OnSaveAction()

        Me.CurrentColumn.Action = Me.DataCleansingActionPicker1.Action
        Me.CurrentColumn.ActionParameters = Me.DataCleansingActionPicker1.ActionParameters

        Me.GridView1.RefreshData()

    End Sub

#End Region

    ''' <summary>
    ''' Marks the close as Cancel so that CloseUp rejects the edited value.
    ''' </summary>
    Private Sub cmdPopupEditCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPopupEditCancel.Click

        Try

            Me._dialogResult = Windows.Forms.DialogResult.Cancel

            Me.HidePopupContainer()

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Rejects the value when the Cancel button was used or the close mode is Cancel or Immediate.
    ''' Otherwise the result of CheckLogic decides, and since it returns True the value is kept.
    ''' </summary>
    Private Sub RepositoryItemPopupContainerEdit1_CloseUp(ByVal sender As Object, ByVal e As CloseUpEventArgs) Handles RepositoryItemPopupContainerEdit1.CloseUp

        Try

            If (Me._dialogResult = Windows.Forms.DialogResult.Cancel OrElse e.CloseMode = PopupCloseMode.Cancel OrElse _
                e.CloseMode = PopupCloseMode.Immediate) Then

                e.AcceptValue = False

            Else

                If Not Me.CheckLogic() Then

                    e.AcceptValue = False

                End If

            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Only an OK close can be blocked here, and only when CheckLogic fails. Every other close goes
    ''' ahead.
    ''' </summary>
    Private Sub RepositoryItemPopupContainerEdit1_QueryCloseUp(ByVal sender As Object, ByVal e As CancelEventArgs) Handles RepositoryItemPopupContainerEdit1.QueryCloseUp

        Try

            If Me._dialogResult = Windows.Forms.DialogResult.OK Then

                If Not Me.CheckLogic() Then

                    e.Cancel = True

                End If

            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Shows the description of the enum value stored in the cell. When the value is Nothing, the
    ''' default text is left as it is.
    ''' </summary>
    Private Sub RepositoryItemPopupContainerEdit1_QueryDisplayText(ByVal sender As Object, ByVal e As QueryDisplayTextEventArgs) Handles RepositoryItemPopupContainerEdit1.QueryDisplayText

        Try

            If Not e.EditValue Is Nothing Then

                e.DisplayText = ZENMEFEN.TaskFactory.CommonMethods.GetEnumDescription(CType(e.EditValue, [Enum]))

            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Prepares the picker before the popup opens. If the cell has no value, the popup is cancelled
    ''' and the picker is left untouched.
    ''' </summary>
    Private Sub RepositoryItemPopupContainerEdit1_QueryPopUp(ByVal sender As Object, ByVal e As CancelEventArgs) Handles RepositoryItemPopupContainerEdit1.QueryPopUp

        Try

            Dim ctlOwner As PopupContainerEdit = CType(sender, PopupContainerEdit)

            Me.CurrentColumn = Me.GetSelectedInputColumn()

            If Not ctlOwner.EditValue Is Nothing Then

                ' The stored value passes through CInt, so it must convert to a number.
                Me.CurrentAction = CType(CInt(ctlOwner.EditValue), DataCleansingActionEnum)

            Else

                e.Cancel = True

                Exit Sub

            End If

            ' Defaulting to Cancel means any close other than the OK button discards the edit.
            Me._dialogResult = Windows.Forms.DialogResult.Cancel

            Me.DataCleansingActionPicker1.InputColumn = Me.CurrentColumn
            Me.DataCleansingActionPicker1.Action = Me.CurrentAction
            Me.DataCleansingActionPicker1.BindData(Me.CurrentColumn.ActionParameters)

        Catch ex As Exception

        End Try

    End Sub

#Region "GetSelectedInputColumn"

    ''' <summary>
    ''' Returns only the first selected row, or Nothing when no row is selected.
    ''' </summary>
    Private Function GetSelectedInputColumn() As DataCleansingInputColumn

        For Each intRow As Integer In Me.GridView1.GetSelectedRows()

            Return CType(Me.GridView1.GetRow(intRow), DataCleansingInputColumn)

        Next

        Return Nothing

    End Function

#End Region

#Region "CheckLogic"

    Private Function CheckLogic() As Boolean

        Return True

    End Function

#End Region

    ''' <summary>
    ''' Deletes only the first selected row, because Exit For stops after one.
    ''' </summary>
    Private Sub RepositoryItemButtonEdit1_ButtonClick(ByVal sender As Object, ByVal e As ButtonPressedEventArgs) Handles RepositoryItemButtonEdit1.ButtonClick

        Try

            For Each intRow As Integer In Me.GridView1.GetSelectedRows()

                Me.GridView1.DeleteRow(intRow)

                Exit For

            Next

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Reads the hidden LineageID of the chosen lookup item and finds the matching input column.
    ''' With no selected row it creates a new entry with the default action
    ''' ReplaceSpecifiedCharactersOrWords. With a selected row it overwrites that row's column
    ''' metadata and keeps its action and parameters.
    ''' </summary>
    Private Sub RepositoryItemLookupInputColumns_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RepositoryItemLookupInputColumns.EditValueChanged

        Try

            Dim ctlOwner As LookUpEdit = CType(sender, LookUpEdit)

            Dim colID As LookUpColumnInfo = ctlOwner.Properties.Columns(2)

            Dim objLineageID As Object = ctlOwner.GetColumnValue(colID)

            Dim intLineageID As Integer = CInt(objLineageID)

            Dim objCacheColumn As IDTSInputColumn100 = Me.cacheInput.InputColumnCollection.GetInputColumnByLineageID(intLineageID)

            Me.CurrentColumn = Me.GetSelectedInputColumn()

            If Me.CurrentColumn Is Nothing Then

                Dim newColumn As New DataCleansingInputColumn

                newColumn.Action = DataCleansingActionEnum.ReplaceSpecifiedCharactersOrWords

                newColumn.CodePage = objCacheColumn.CodePage
                newColumn.DataType = objCacheColumn.DataType
                newColumn.Length = objCacheColumn.Length
                newColumn.LineageID = objCacheColumn.LineageID
                newColumn.Name = objCacheColumn.Name
                newColumn.Precision = objCacheColumn.Precision
                newColumn.Scale = objCacheColumn.Scale

                ' Adding to the bound list only shows up in the grid after RefreshData.
                Me._replaceColumns.Add(newColumn)

                Dim intIndex As Integer = Me.GridView1.FocusedRowHandle
                Me.GridView1.RefreshData()
                ' MoveBy moves relative to the focused row. With three entries, focus moves two
                ' rows down from where it was.
                Me.GridView1.MoveBy(Me._replaceColumns.Count - 1)

            Else

                Me.CurrentColumn.LineageID = objCacheColumn.LineageID
                Me.CurrentColumn.DataType = objCacheColumn.DataType
                Me.CurrentColumn.Name = objCacheColumn.Name
                Me.CurrentColumn.Length = objCacheColumn.Length
                Me.CurrentColumn.Scale = objCacheColumn.Scale
                Me.CurrentColumn.Precision = objCacheColumn.Precision
                Me.CurrentColumn.CodePage = objCacheColumn.CodePage
            End If


        Catch ex As Exception

        End Try

    End Sub

#Region "GridView 'FocusedColumn' & 'FocusedRowObjectChanged'"

    ''' <summary>
    ''' When the lookup opens on the Name column, this collects the LineageIDs of every other row
    ''' and filters them out of a fresh view. The current row's own ID is not collected, so its
    ''' value stays selectable. Example: rows with IDs 10 and 12, current row 12, gives the filter
    ''' "LineageID NOT IN( 10 )".
    ''' </summary>
    Private Sub GridView1_ShownEditor(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridView1.ShownEditor

        Dim cmbReplaceColumns As LookUpEdit
        Dim usedIDs As List(Of String)

        Try

            Me.CurrentColumn = Me.GetSelectedInputColumn()

            Dim activeView As GridView = CType(sender, GridView)
            cmbReplaceColumns = TryCast(activeView.ActiveEditor, LookUpEdit)

            If (activeView.FocusedColumn.FieldName = "Name" AndAlso Not cmbReplaceColumns Is Nothing) Then

                usedIDs = New List(Of String)()
                For Each col As DataCleansingInputColumn In Me._replaceColumns
                    Dim objLineageID As Object = col.LineageID

                    If objLineageID Is Nothing OrElse objLineageID Is DBNull.Value Then
                    Else

                        If (Me.CurrentColumn Is Nothing OrElse col.LineageID <> Me.CurrentColumn.LineageID) Then
                            usedIDs.Add(objLineageID.ToString())
                        End If
                    End If
                Next

                ' Set the data source to a filtered data view.
                Me.CacheView = New DataView(CacheColumns)
                cmbReplaceColumns.Properties.DataSource = Me.CacheView

                ' With no IDs collected the filter is left off, which avoids an empty NOT IN list.
                If (usedIDs.Count > 0) Then
                    Me.CacheView.RowFilter = String.Format("LineageID NOT IN( {0} )", String.Join(",", usedIDs.ToArray()))
                End If
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Disposes the per-edit filtered view, so the next ShownEditor builds a fresh one.
    ''' </summary>
    Private Sub GridView1_HiddenEditor(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridView1.HiddenEditor

        Try

            If (Not Me.CacheView Is Nothing) Then

                Me.CacheView.Dispose()
                Me.CacheView = Nothing
            End If

        Catch ex As Exception

        End Try
    End Sub

    Private CacheTable As DataTable
    ''' <summary>
    ''' CacheColumns is built once in LoadRepositoryItems and is the source for every filtered
    ''' CacheView.
    ''' </summary>
    Private CacheColumns As DataTable
    Private CacheView As DataView

#End Region

#End Region

#End Region

#End Region
End Class

End Namespace
