' Lets a user edit a list of output column definitions in a DevExpress grid. SetColumns binds the
' list, and GetColumns, GetRemovedColumns and ValidateColumns read it back. CanAddNewRows and
' ShowIncludeColumn are only read inside SetColumns, so set them before calling it. The delete
' button removes the selected row, records it in mColumnsRemoved and rebinds the grid. Choosing a
' data type resets a row's length, precision, scale and code page to that type's defaults, and
' ValidateColumns reports whatever still breaks the per-type rules.
Imports DevExpress.XtraGrid
Imports ZENMEFEN.ExpressionEngine.Engine

Public Class ColumnsEditor


    ''' <summary>
    ''' Converts the grid's current binding list back to a plain list, so rows added or deleted in
    ''' the grid since SetColumns are included.
    ''' </summary>
    Function GetColumns() As List(Of OutputColumnForPlaceholder)
        Return CommonMethods.ConvertBindingListToList(Of OutputColumnForPlaceholder)(Me.GridControl1.DataSource)

    End Function

    ''' <summary>
    ''' Grows by one entry for each confirmed delete and is never cleared here, so it covers every
    ''' removal since the control was created, across rebinds.
    ''' </summary>
    Private mColumnsRemoved As List(Of OutputColumnForPlaceholder) = New List(Of OutputColumnForPlaceholder)
    Function GetRemovedColumns() As List(Of OutputColumnForPlaceholder)
        Return mColumnsRemoved
    End Function

    ''' <summary>
    ''' When CanAddNewRows is True, the AllowEdit flags are not set back to True here, so an earlier
    ''' call with False keeps those columns read-only.
    ''' </summary>
    Sub SetColumns(ByVal columns As List(Of OutputColumnForPlaceholder))
        Me.IncludeGridColumn.Visible = Me.ShowIncludeColumn

        Me.GridView1.OptionsBehavior.AllowAddRows = If(Me.CanAddNewRows, DevExpress.Utils.DefaultBoolean.True, DevExpress.Utils.DefaultBoolean.False)

        If Me.CanAddNewRows = False Then
            Me.GridView1.OptionsView.NewItemRowPosition = DevExpress.XtraGrid.Views.Grid.NewItemRowPosition.None
            Me.NameColumn.OptionsColumn.AllowEdit = False
            Me.DataTypeColumn.OptionsColumn.AllowEdit = False

            Me.CodePageColumn.OptionsColumn.AllowEdit = False
            Me.LengthColumn.OptionsColumn.AllowEdit = False
            Me.PrecisionColumn.OptionsColumn.AllowEdit = False
            Me.ScaleColumn.OptionsColumn.AllowEdit = False
        End If


        ' The grid is bound to a binding list built from the caller's list, and later edits are
        ' read back through GetColumns.
        Me.GridControl1.DataSource = CommonMethods.ConvertColumnsToBindingList(Of OutputColumnForPlaceholder)(columns)
    End Sub

    ''' <summary>
    ''' Defaults to True, so new rows and full editing are allowed unless a caller turns this off
    ''' before SetColumns.
    ''' </summary>
    Private mCanAddNewRows As Boolean = True
    Public Property CanAddNewRows() As Boolean
        Get
            Return mCanAddNewRows
        End Get
        Set(value As Boolean)
            mCanAddNewRows = value
        End Set
    End Property
    ''' <summary>
    ''' Defaults to False, which hides the include column until a caller sets it before SetColumns.
    ''' </summary>
    Private _ShowIncludeColumn As Boolean
    Public Property ShowIncludeColumn() As Boolean
        Get
            Return _ShowIncludeColumn
        End Get
        Set(value As Boolean)
            _ShowIncludeColumn = value
        End Set
    End Property


    Private Sub RepositoryItemDeleteColumnButton_ButtonClick(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles RepositoryItemDeleteColumnButton.ButtonClick
        Try

            ' Returns quietly when the selected handle maps to no data row, so no confirmation is
            ' shown for an empty grid.
            If Me.GridView1.GetRow(Me.GridView1.GetSelectedRows(0)) Is Nothing Then Return
            If MessageHandler.ShowMessage("Are you sure you want to remove this column?", "Delete?", MessageBoxButtons.YesNo, MessageBoxIcon.Information, Nothing) = Windows.Forms.DialogResult.Yes Then
                Dim row As OutputColumnForPlaceholder = Me.GridView1.GetRow(Me.GridView1.GetSelectedRows(0))
                ' The row is removed from a list copy and that copy is rebound, so the grid shows
                ' the shorter list and GetColumns no longer returns the deleted row.
                Dim dataSource As List(Of OutputColumnForPlaceholder) = CommonMethods.ConvertBindingListToList(Of OutputColumnForPlaceholder)(Me.GridControl1.DataSource)
                Me.mColumnsRemoved.Add(row)
                dataSource.Remove(row)

                Me.GridControl1.DataSource = CommonMethods.ConvertColumnsToBindingList(Of OutputColumnForPlaceholder)(dataSource)
            End If
        Catch ex As Exception
            MessageHandler.ShowMessage("An error occurred while deleting this column: " & ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
        End Try
    End Sub
    Private Function ValidateColumnAndParameterName(ByVal value As String) As Boolean
        ' Accepts 1 to 128 characters: a leading letter or digit, then word characters, #, @,
        ' whitespace or hyphens. "Order Total-2" passes, while "_id" and an empty string fail.
        Dim r As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("^[a-zA-Z\d][\w#@\s\-]{0,127}$")
        Return r.IsMatch(value)

    End Function

    Private Sub ColumnNameTextbox_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ColumnNameTextbox.Validating
        Try
            If Not ValidateColumnAndParameterName(CType(sender, DevExpress.XtraEditors.TextEdit).Text) Then
                MessageHandler.ShowMessage("Invalid column name. Only letters, spaces, numbers, dashes and underscores can be used.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
                ' Cancelling the Validating event keeps focus in the name editor until the user
                ' enters a valid name.
                e.Cancel = True
            End If
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Resets the focused row's size fields to defaults for the chosen type. For example, picking
    ''' DBString on a row with Length 0 gives Length 50 and CodePage 1252, but a row already at
    ''' Length 200 keeps 200. String and WString force Length to 0, and Decimal sets Precision 18
    ''' and Scale 0 but leaves Length alone.
    ''' </summary>
    Private Sub DataTypeGridLookupEdit_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataTypeGridLookupEdit.EditValueChanged
        Try

            Dim dRow As OutputColumnForPlaceholder = Me.GridView1.GetRow(Me.GridView1.FocusedRowHandle)
            Dim dType As ZENMEFEN.ExpressionEngine.Engine.Enums.DataTypeEnum = CType(CType(sender, DevExpress.XtraEditors.LookUpEdit).EditValue, ZENMEFEN.ExpressionEngine.Engine.Enums.DataTypeEnum)
            Select Case dType
                Case ZENMEFEN.ExpressionEngine.Engine.Enums.DataTypeEnum.DBString
                    dRow.CodePage = 1252
                    If dRow.Length = 0 Then dRow.Length = 50
                Case ZENMEFEN.ExpressionEngine.Engine.Enums.DataTypeEnum.DBWString
                    dRow.CodePage = 0
                    If dRow.Length = 0 Then dRow.Length = 50
                Case ZENMEFEN.ExpressionEngine.Engine.Enums.DataTypeEnum.Decimal
                    dRow.Precision = 18
                    dRow.Scale = 0
                    dRow.CodePage = 0
                Case ZENMEFEN.ExpressionEngine.Engine.Enums.DataTypeEnum.ByteString
                    If dRow.Length = 0 Then dRow.Length = 50
                    dRow.CodePage = 0
                Case ZENMEFEN.ExpressionEngine.Engine.Enums.DataTypeEnum.String
                    dRow.CodePage = 1252
                    dRow.Length = 0
                Case ZENMEFEN.ExpressionEngine.Engine.Enums.DataTypeEnum.WString
                    dRow.CodePage = 0
                    dRow.Length = 0
                ' Any type not listed above has no sizes, so all four values are cleared.
                Case Else
                    dRow.Length = 0
                    dRow.Precision = 0
                    dRow.Scale = 0
                    dRow.CodePage = 0
            End Select

            ' The new type is stored only after its defaults are applied, so both change within
            ' one edit.
            dRow.ExpressionDataType = dType


            ' The cells are refreshed one by one because the row object was changed directly
            ' rather than through the grid editor.
            Me.GridView1.RefreshRowCell(Me.GridView1.FocusedRowHandle, Me.GridView1.Columns("DataType"))
            Me.GridView1.RefreshRowCell(Me.GridView1.FocusedRowHandle, Me.GridView1.Columns("Length"))
            Me.GridView1.RefreshRowCell(Me.GridView1.FocusedRowHandle, Me.GridView1.Columns("Precision"))
            Me.GridView1.RefreshRowCell(Me.GridView1.FocusedRowHandle, Me.GridView1.Columns("Scale"))
            Me.GridView1.RefreshRowCell(Me.GridView1.FocusedRowHandle, Me.GridView1.Columns("CodePage"))

            Me.GridView1.RefreshData()

        Catch ex As Exception
            MessageHandler.ShowMessage("An error occurred while changing the data type: " & ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
        End Try
    End Sub

    Private Sub ColumnsEditor_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' These enum values, given as strings, are passed to the loader to exclude them from
            ' the data type lookup.
            Dim lookupColumns2Exclude() As String = {"0", "1", "-2"}

            CommonMethods.LoadComboBoxWithEnum(Me.DataTypeGridLookupEdit, GetType(Enums.DataTypeEnum), "Select Data Type", "", False, lookupColumns2Exclude)

        Catch

        End Try
    End Sub

    ''' <summary>
    ''' Builds one line of text for each failed rule and returns the concatenation, so an empty
    ''' string means every column passed. A DBString column with CodePage 0 and Length 9000 yields
    ''' two lines.
    ''' </summary>
    Function ValidateColumns() As String
        Dim errorMessage As String = String.Empty
        Dim dataSource As List(Of OutputColumnForPlaceholder) = CommonMethods.ConvertBindingListToList(Of OutputColumnForPlaceholder)(Me.GridControl1.DataSource)

        For Each c As OutputColumnForPlaceholder In dataSource
            ' This check applies to every type before the per-type rules. A DBString with Length
            ' -5 passes the 1-to-8000 test, because -5 is neither 0 nor above 8000, so only this
            ' message is added.
            If c.Length < 0 Then errorMessage &= c.Name & " has an invalid length. Must be greater than 0." & vbNewLine

            Select Case c.DataType
                Case ZENMEFEN.ExpressionEngine.Engine.Enums.DataTypeEnum.DBString 'Character
                    If c.CodePage = 0 Then errorMessage &= c.Name & " has an invalid code page. Default is 1252." & vbNewLine
                    If c.Length = 0 OrElse c.Length > 8000 Then errorMessage &= c.Name & " has an invalid length. Must be between 1 and 8000." & vbNewLine
                Case ZENMEFEN.ExpressionEngine.Engine.Enums.DataTypeEnum.DBWString
                    'character Unicode
                    If c.CodePage <> 0 Then errorMessage &= c.Name & " has an invalid code page. Must be 0." & vbNewLine
                    ' DBWString allows at most 4000, half the 8000 limit used for DBString and
                    ' ByteString.
                    If c.Length = 0 OrElse c.Length > 4000 Then errorMessage &= c.Name & " has an invalid length. Must be between 1 and 4000." & vbNewLine

                Case ZENMEFEN.ExpressionEngine.Engine.Enums.DataTypeEnum.Decimal 'Numeric
                    'Decimal
                    If c.Precision = 0 Then errorMessage &= c.Name & " has an invalid precision. Must be between greater than 0. Default is 18." & vbNewLine
                Case ZENMEFEN.ExpressionEngine.Engine.Enums.DataTypeEnum.ByteString 'Character Binary
                    If c.Length = 0 OrElse c.Length > 8000 Then errorMessage &= c.Name & " has an invalid length. Must be between 1 and 8000." & vbNewLine
                Case ZENMEFEN.ExpressionEngine.Engine.Enums.DataTypeEnum.String
                    If c.CodePage = 0 Then errorMessage &= c.Name & " has an invalid code page. Default is 1252." & vbNewLine
                    If c.Length <> 0 Then errorMessage &= c.Name & " has an invalid length. Must be 0." & vbNewLine
                Case ZENMEFEN.ExpressionEngine.Engine.Enums.DataTypeEnum.WString
                    If c.CodePage <> 0 Then errorMessage &= c.Name & " has an invalid code page. Must be 0." & vbNewLine
                    If c.Length <> 0 Then errorMessage &= c.Name & " has an invalid length. Must be 0." & vbNewLine
                ' Other types are not reported but normalised in place; these writes change the
                ' bound row objects themselves.
                Case Else
                    c.Length = 0

                    c.Precision = 0
                    c.Scale = 0
                    c.CodePage = 0
            End Select
        Next
        Return errorMessage
    End Function
End Class
