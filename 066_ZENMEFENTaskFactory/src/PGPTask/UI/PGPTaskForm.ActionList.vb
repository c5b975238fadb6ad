' Supplies the PGP task form's help link key and fills the action lookup editor with every
' PGPTaskActionEnum value, shown with underscores turned into spaces.
Imports ZENMEFEN.TaskFactory.PGPTask
Imports ZENMEFEN.TaskFactory.Helper.Constants
Imports ZENMEFEN.TaskFactory.Helper

Imports ZENMEFEN.TaskFactory.ConnectionReceiveProperties
Imports GarbeNix.TaskFactory140.UI
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports ZENMEFEN.TaskFactory.PGPTask.UI.SFTPConnector


Imports Microsoft.SqlServer.Dts.Runtime
Imports System.Management

Namespace PGPTask.UI
Partial Class PGPTaskForm
    Inherits BaseForm

    ''' <summary>
    ''' The setter discards any assigned value, so the help key is always the fixed string below.
    ''' </summary>
    Protected Overrides Property HelpLinkURL As String
        Get
            Return "taskfactory-help-pgptask"
        End Get
        Set(value As String)
        End Set
    End Property

    Private Sub LoadActionLookupEdit()
        Dim items As List(Of ListItem)
        ' A DataSource that is already set means the list was built before, so repeat calls add no
        ' duplicate columns.
        If ActionLookupEdit.Properties.DataSource Is Nothing Then
            items = New List(Of ListItem)
            For Each actionValue As Object In [Enum].GetValues(GetType(Enums.PGPTaskActionEnum))
                ' Each underscore in the enum name becomes a space, so a name like A_B displays as
                ' "A B".
                items.Add(New ListItem With {.Value = actionValue, .Text = [Enum].GetName(GetType(Enums.PGPTaskActionEnum), actionValue).Replace("_", " ")})
            Next
            ' The column indexes used below depend on this order: 0 is the hidden Value column and
            ' 1 is the Text column captioned "Action".
            ActionLookupEdit.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Value"))
            ActionLookupEdit.Properties.Columns(0).Visible = False
            ActionLookupEdit.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Text"))
            ActionLookupEdit.Properties.Columns(1).Caption = "Action"
            ActionLookupEdit.Properties.DisplayMember = "Text"
            ActionLookupEdit.Properties.ValueMember = "Value"
            ActionLookupEdit.Properties.DataSource = items
        End If
    End Sub

End Class
End Namespace
