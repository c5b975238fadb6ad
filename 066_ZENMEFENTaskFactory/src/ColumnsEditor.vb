' Hosts a grid editor where the user lists output columns, chooses a data type for each, and
' deletes or validates them. A caller sets CanAddNewRows and ShowIncludeColumn, then calls
' SetColumns, which applies both settings and binds the list to the grid. Edits go straight to the
' bound rows, and GetColumns reads them back. Deleted rows are moved into a separate list that
' GetRemovedColumns returns. ValidateColumns checks the rows against per-type limits and returns a
' text report.
Imports System.ComponentModel
Imports System.Text.RegularExpressions

Public Class ColumnsEditor

#Region " Global Variable "
    ''' <summary>
    ''' Collects every column the user confirms for deletion; it grows with each deletion and is not
    ''' cleared anywhere in this class.
    ''' </summary>
    Dim OutputColumns As New List(Of OutputColumnForPlaceholder)
    ''' <summary>
    ''' Defaults to True, so the grid allows new rows unless a caller turns this off before calling
    ''' SetColumns.
    ''' </summary>
    Dim _canAddNewRows As Boolean = True
    Dim _showIncludeColumn As Boolean
#End Region

#Region " Public Methods "
    ''' <summary>
    ''' Rebuilds a list from the grid's current binding source, so the result includes rows the user
    ''' added or edited.
    ''' </summary>
    Public Function GetColumns() As List(Of OutputColumnForPlaceholder)
        Return CommonMethods.ConvertBindingListToList(Of OutputColumnForPlaceholder)(GridControl1.DataSource)
    End Function

    ''' <summary>
    ''' Returns the shared removal list itself rather than a copy, so changes made by the caller
    ''' also change this editor's record.
    ''' </summary>
    Public Function GetRemovedColumns() As List(Of OutputColumnForPlaceholder)
        Return OutputColumns
    End Function

    ''' <summary>
    ''' Reads CanAddNewRows and ShowIncludeColumn when it runs, so set those properties first;
    ''' changing them later has no effect until the next call.
    ''' </summary>
    Public Sub SetColumns(ByVal columns As List(Of OutputColumnForPlaceholder))

        IncludeGridColumn.Visible = ShowIncludeColumn

        GridView1.OptionsBehavior.AllowAddRows = If(CanAddNewRows = True, DevExpress.Utils.DefaultBoolean.True, DevExpress.Utils.DefaultBoolean.False)
        ' When new rows are off, the new-item row is hidden and every column except Include
        ' becomes read-only. A grid set up this way stays read-only, because no branch turns
        ' editing back on.
        If (CanAddNewRows = False) Then
            GridView1.OptionsView.NewItemRowPosition = DevExpress.XtraGrid.Views.Grid.NewItemRowPosition.None
            NameColumn.OptionsColumn.AllowEdit = False
            DataTypeColumn.OptionsColumn.AllowEdit = False
            CodePageColumn.OptionsColumn.AllowEdit = False
            LengthColumn.OptionsColumn.AllowEdit = False
            PrecisionColumn.OptionsColumn.AllowEdit = False
            ScaleColumn.OptionsColumn.AllowEdit = False
        End If

        ' Binding happens last, after the view options are set.
        GridControl1.DataSource = CommonMethods.ConvertColumnsToBindingList(Of OutputColumnForPlaceholder)(columns)
    End Sub

    Public Property CanAddNewRows() As Boolean
        Get
            Return _canAddNewRows
        End Get
        Set(value As Boolean)
            _canAddNewRows = value
        End Set
    End Property

    Public Property ShowIncludeColumn() As Boolean
        Get
            Return _showIncludeColumn
        End Get
        Set(value As Boolean)
            _showIncludeColumn = value
        End Set
    End Property

#End Region

#Region " Private Functions "

    ''' <summary>
    ''' Event handler for delete button click event on grid view
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub RepositoryItemDeleteColumnButton_ButtonClick(sender As System.Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles RepositoryItemDeleteColumnButton.ButtonClick
        Try
            ' Uses the first selected row. If no row is selected, the index throws, and the catch
            ' below reports the error.
            If GridView1.GetRow(GridView1.GetSelectedRows()(0)) Is Nothing Then Return

            If (MessageHandler.ShowMessage("Are you sure you want to remove this column?", "Delete?", MessageBoxButtons.YesNo, MessageBoxIcon.Information, Nothing) = DialogResult.Yes) Then
                ' Getting the column that is being deleted
                Dim deletingColumn As OutputColumnForPlaceholder = GridView1.GetRow(GridView1.GetSelectedRows()(0))
                Dim myOutputColumns As List(Of OutputColumnForPlaceholder)
                Dim myRemoved As Boolean

                myOutputColumns = CommonMethods.ConvertBindingListToList(Of OutputColumnForPlaceholder)(GridControl1.DataSource)

                ' The column is recorded as removed before it leaves the grid's list. The list is
                ' then bound again as a new binding list so the grid shows the smaller set.
                OutputColumns.Add(deletingColumn)
                myRemoved = myOutputColumns.Remove(deletingColumn)

                GridControl1.DataSource = CommonMethods.ConvertColumnsToBindingList(Of OutputColumnForPlaceholder)(myOutputColumns)

            End If
        Catch ex As Exception
            MessageHandler.ShowMessage("An error occurred while deleting this column: " & ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        End Try
    End Sub
#Region "Events For Output Columns"

    ''' <summary>
    ''' Accepts 1 to 128 characters. The first must be an ASCII letter or digit, and the rest may be
    ''' word characters, #, @, whitespace or hyphens. For example, "Order Total" passes, while "_id"
    ''' and an empty string fail.
    ''' </summary>
    Private Function IsColumnNameValid(s As String) As Boolean
        Dim rx As New Regex("^[a-zA-Z\d][\w#@\s\-]{0,127}$")
        Return rx.IsMatch(s)
    End Function

    ''' <summary>
    ''' Event handler for column name validating event of the column grid.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e">Event arguments</param>
    Private Sub ColumnNameTextbox_Validating(sender As Object, e As CancelEventArgs) Handles ColumnNameTextbox.Validating
        Try
            If Not IsColumnNameValid(DirectCast(sender, DevExpress.XtraEditors.TextEdit).Text) Then
                MessageHandler.ShowMessage("Invalid column name. Only letters, spaces, numbers, dashes and underscores can be used.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                ' Cancelling keeps focus in the name editor until the user enters a valid name.
                ' Any exception, such as a sender that is not a TextEdit, is swallowed and the
                ' value is accepted.
                e.Cancel = True
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Create and set the data type gridlookup edit
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e">Event arguments</param>
    Private Sub DataTypeGridLookupEdit_EditValueChanged(sender As Object, e As EventArgs) Handles DataTypeGridLookupEdit.EditValueChanged
        Try
            ' Any exception in this handler is reported, for example when no column object is
            ' behind the focused row. The cell then keeps its earlier values.
            Dim currentColumn As OutputColumnForPlaceholder = GridView1.GetRow(GridView1.FocusedRowHandle)

            Dim selectedDataType As Enums.DataTypeEnum = CType(DirectCast(sender, DevExpress.XtraEditors.LookUpEdit).EditValue, Enums.DataTypeEnum)
            ' Resets size fields to match the chosen type. For example, choosing DT_STR on a row
            ' with Length 0 gives CodePage 1252 and Length 50, while a row that already has Length
            ' 200 keeps 200. DT_NUMERIC always resets Precision to 18 and Scale to 0 but leaves
            ' Length alone.
            Select Case selectedDataType
                Case Enums.DataTypeEnum.DT_STR
                    currentColumn.CodePage = 1252

                    If currentColumn.Length = 0 Then
                        currentColumn.Length = 50
                    End If
                Case Enums.DataTypeEnum.DT_WSTR
                    currentColumn.CodePage = 0
                    If currentColumn.Length = 0 Then
                        currentColumn.Length = 50
                    End If
                Case Enums.DataTypeEnum.DT_NUMERIC
                    currentColumn.Precision = 18
                    currentColumn.Scale = 0
                    currentColumn.CodePage = 0

                Case Enums.DataTypeEnum.DT_BYTES
                    If currentColumn.Length = 0 Then
                        currentColumn.Length = 50
                    End If
                    currentColumn.CodePage = 0

                Case Enums.DataTypeEnum.DT_TEXT
                    currentColumn.CodePage = 1252
                    currentColumn.Length = 0

                Case Enums.DataTypeEnum.DT_NTEXT
                    currentColumn.CodePage = 0
                    currentColumn.Length = 0
                Case Else

                    ' Any other type keeps no length, precision, scale or code page, so all four
                    ' are zeroed.
                    currentColumn.Length = 0
                    currentColumn.Precision = 0
                    currentColumn.Scale = 0
                    currentColumn.CodePage = 0
            End Select
            currentColumn.ExpressionDataType = selectedDataType


            'Refresh data for the columns that depend on the data type
            GridView1.RefreshRowCell(GridView1.FocusedRowHandle, GridView1.Columns("DataType"))
            ' The row object was changed in code rather than through the grid's editors, so each
            ' dependent cell is redrawn and the view is refreshed to show the new values.
            GridView1.RefreshRowCell(GridView1.FocusedRowHandle, GridView1.Columns("Length"))
            GridView1.RefreshRowCell(GridView1.FocusedRowHandle, GridView1.Columns("Precision"))
            GridView1.RefreshRowCell(GridView1.FocusedRowHandle, GridView1.Columns("Scale"))
            GridView1.RefreshRowCell(GridView1.FocusedRowHandle, GridView1.Columns("CodePage"))
            GridView1.RefreshData()
        Catch ex As Exception
            MessageHandler.ShowMessage("An error occurred while changing the data type: " & ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Load form and set any attributes.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e">Event arguments</param>
    Private Sub ColumnsEditor_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' These enum value strings are left out of the lookup list. Errors while filling the
            ' list are swallowed, which can leave the lookup empty.
            Dim DataTypeEnumStringsToExclude As String() = New String() {"0", "1", "-2"}

            CommonMethods.LoadComboBoxWithEnum(DataTypeGridLookupEdit, GetType(Enums.DataTypeEnum), "Select Data Type", String.Empty, False, DataTypeEnumStringsToExclude)
        Catch ex As Exception
        End Try
    End Sub
#End Region

#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Returns an empty string when every row passes. Otherwise it returns one CRLF-terminated line
    ''' per problem. For example, a DT_WSTR row with CodePage 1252 and Length 5000 produces two
    ''' lines.
    ''' </summary>
    Public Function ValidateColumns() As String
        Dim strValidateColmn As String = String.Empty
        Dim myOutputColumns As List(Of OutputColumnForPlaceholder)

        myOutputColumns = CommonMethods.ConvertBindingListToList(Of OutputColumnForPlaceholder)(GridControl1.DataSource)

        For Each tempColumn In myOutputColumns
            ' Runs for every type before the per-type checks. A DT_STR row with Length -5 gets
            ' only this message, because -5 is neither 0 nor above 8000.
            If tempColumn.Length < 0 Then
                strValidateColmn = strValidateColmn & tempColumn.Name & " has an invalid length. Must be greater than 0." & vbCrLf
            End If

            ' Branches on DataType. The data type editor handler above sets ExpressionDataType.
            Select Case tempColumn.DataType
                Case Enums.DataTypeEnum.DT_STR

                    If tempColumn.CodePage = 0 Then
                        strValidateColmn = strValidateColmn & tempColumn.Name & " has an invalid code page. Default is 1252." & vbCrLf
                    End If

                    If tempColumn.Length = 0 OrElse tempColumn.Length > 8000 Then
                        strValidateColmn = strValidateColmn & tempColumn.Name & " has an invalid length. Must be between 1 and 8000." & vbCrLf
                    End If

                Case Enums.DataTypeEnum.DT_WSTR
                    If tempColumn.CodePage <> 0 Then
                        strValidateColmn = strValidateColmn & tempColumn.Name & " has an invalid code page. Must be 0." & vbCrLf
                    End If
                    If tempColumn.Length = 0 OrElse tempColumn.Length > 4000 Then
                        strValidateColmn = strValidateColmn & tempColumn.Name & " has an invalid length. Must be between 1 and 4000." & vbCrLf
                    End If

                Case Enums.DataTypeEnum.DT_NUMERIC
                    If tempColumn.Precision = 0 Then
                        strValidateColmn = strValidateColmn & tempColumn.Name & " has an invalid precision. Must be between greater than 0. Default is 18." & vbCrLf
                    End If

                Case Enums.DataTypeEnum.DT_BYTES
                    If tempColumn.Length = 0 OrElse tempColumn.Length > 8000 Then
                        strValidateColmn = strValidateColmn & tempColumn.Name & " has an invalid length. Must be between 1 and 8000." & vbCrLf
                    End If

                Case Enums.DataTypeEnum.DT_TEXT
                    If tempColumn.CodePage = 0 Then
                        strValidateColmn = strValidateColmn & tempColumn.Name & " has an invalid code page. Default is 1252." & vbCrLf
                    End If
                    If tempColumn.Length <> 0 Then
                        strValidateColmn = strValidateColmn & tempColumn.Name & " has an invalid length. Must be 0." & vbCrLf
                    End If

                Case Enums.DataTypeEnum.DT_NTEXT
                    If tempColumn.CodePage <> 0 Then
                        strValidateColmn = strValidateColmn & tempColumn.Name & " has an invalid code page. Must be 0." & vbCrLf
                    End If
                    If tempColumn.Length <> 0 Then
                        strValidateColmn = strValidateColmn & tempColumn.Name & " has an invalid length. Must be 0." & vbCrLf
                    End If

                ' For types without size rules, this branch writes zeros into the row objects
                ' rather than reporting anything, so calling the function can change the data.
                Case Else
                    tempColumn.Length = 0
                    tempColumn.Precision = 0
                    tempColumn.Scale = 0
                    tempColumn.CodePage = 0
            End Select
        Next

        Return strValidateColmn

    End Function
#End Region

End Class
