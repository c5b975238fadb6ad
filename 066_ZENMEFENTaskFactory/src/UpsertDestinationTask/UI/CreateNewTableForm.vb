Imports System.Data.Common
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper

Namespace UpsertDestinationTask.UI

    ''' <summary>
    ''' The "&lt;Create New Table...&gt;" dialog of the Upsert Destination editor: offers a CREATE TABLE statement
    ''' for the columns that reach the component's input, lets the user edit the name and the statement, runs it
    ''' on the destination connection and hands back the new table's name (NewTableName).
    ''' </summary>
    Public Class CreateNewTableForm
        Inherits System.Windows.Forms.Form

        Private ReadOnly _connectionManager As ConnectionManager
        Private ReadOnly _metaData As IDTSComponentMetaData100
        Friend ReadOnly TableNameTextBox As New TextBox()
        Friend ReadOnly StatementTextBox As New TextBox()
        Friend WithEvents OkButton As New Button()
        Private ReadOnly _cancelButton As New Button()

        Public Sub New(ByVal connectionManager As ConnectionManager, ByVal metaData As IDTSComponentMetaData100, ByVal serviceProvider As IServiceProvider)
            _connectionManager = connectionManager
            _metaData = metaData
            Me.Text = "Create New Table"
            Me.StartPosition = FormStartPosition.CenterParent
            Me.Size = New Size(520, 400)
            Dim top As New Panel() With {.Dock = DockStyle.Top, .Height = 28}
            top.Controls.Add(TableNameTextBox)
            top.Controls.Add(New Label() With {.Text = "Table name:", .Dock = DockStyle.Left, .Width = 80, .TextAlign = ContentAlignment.MiddleLeft})
            TableNameTextBox.Dock = DockStyle.Fill
            StatementTextBox.Multiline = True
            StatementTextBox.ScrollBars = ScrollBars.Both
            StatementTextBox.Dock = DockStyle.Fill
            Dim buttons As New FlowLayoutPanel() With {.Dock = DockStyle.Bottom, .Height = 34, .FlowDirection = FlowDirection.RightToLeft}
            _cancelButton.Text = "Cancel"
            _cancelButton.DialogResult = DialogResult.Cancel
            OkButton.Text = "OK"
            buttons.Controls.Add(_cancelButton)
            buttons.Controls.Add(OkButton)
            Me.Controls.Add(StatementTextBox)
            Me.Controls.Add(top)
            Me.Controls.Add(buttons)
            Me.CancelButton = _cancelButton
            AddHandler TableNameTextBox.TextChanged, Sub() StatementTextBox.Text = GetCreateTableStatement(TableNameTextBox.Text)
            TableNameTextBox.Text = SharedMethods.FixTableName(If(String.IsNullOrEmpty(metaData.Name), "Upsert Destination", metaData.Name))
        End Sub

        ''' <summary>The name of the table the statement created (as typed, in brackets).</summary>
        Public ReadOnly Property NewTableName As String
            Get
                Return SharedMethods.FixTableName(TableNameTextBox.Text)
            End Get
        End Property

        ''' <summary>One column for each column of the input's upstream (virtual) columns, typed as SQL Server types.</summary>
        Public Function GetCreateTableStatement(ByVal tableName As String) As String
            Dim columns As New List(Of String)
            If _metaData.InputCollection.Count > 0 Then
                For Each column As IDTSVirtualInputColumn100 In _metaData.InputCollection(0).GetVirtualInput().VirtualInputColumnCollection
                    Dim sqlType = ColumnBase.GetSQLServerDataType(New ColumnBase(column.Name, CType(column.DataType, Enums.DataTypeEnum), column.Length, column.CodePage, column.Scale, column.Precision))
                    columns.Add(String.Format("    [{0}] {1} NULL", column.Name.Replace("]", "]]"), sqlType))
                Next
            End If
            Return String.Format("CREATE TABLE {0} ({1}{2}{1})", SharedMethods.FixTableName(tableName), Environment.NewLine, String.Join("," & Environment.NewLine, columns))
        End Function

        Private Sub OkButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OkButton.Click
            Try
                Dim connection As DbConnection = TryCast(_connectionManager.AcquireConnection(Nothing), DbConnection)
                If connection Is Nothing Then
                    Throw New Exception(String.Format("The connection manager {0} gives no ADO.NET connection.", _connectionManager.Name))
                End If
                If connection.State <> ConnectionState.Open Then connection.Open()
                Using command As DbCommand = connection.CreateCommand()
                    command.CommandText = StatementTextBox.Text
                    command.ExecuteNonQuery()
                End Using
                Me.DialogResult = DialogResult.OK
            Catch ex As Exception
                MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Me)
            End Try
        End Sub

    End Class

End Namespace
