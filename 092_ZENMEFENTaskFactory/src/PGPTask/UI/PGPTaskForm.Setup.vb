' Builds the PGP task editor form and fills its lookup controls. The constructor shows a loading
' indicator, applies the skin, creates the designer controls, and then stores the task host,
' connections and design services in fields, in that order. The secret key form is then created
' from those stored fields. The helper methods fill the action dropdown from the action enum and
' fill key lists from a key file read by PGPMethods. Each lookup pairs a hidden Value column with
' a visible Text column, so the control shows text but returns the enum value or key id.
Option Explicit On
Option Strict On

Imports DTSExecResult = Microsoft.SqlServer.Dts.Runtime.DTSExecResult
Imports ConnectionInfo = ZENMEFEN.TaskFactory.Connection.ConnectionInfo
Imports ZENMEFEN.TaskFactory.Connection
Imports ZENMEFEN.TaskFactory.Enums
Imports DevExpress.XtraEditors
Imports System.Collections.Generic
Imports System.Drawing

Namespace PGPTask.UI
Partial Public Class PGPTaskForm
    Inherits ZENMEFEN.TaskFactory.BaseForm

    Protected Overrides Property HelpLinkURL() As String
        Get
            Return "taskfactory-help-pgptask"
        End Get
        Set(ByVal value As String)
        End Set
    End Property

    Public Sub New(ByVal taskHost As Microsoft.SqlServer.Dts.Runtime.TaskHost, ByVal connections As Microsoft.SqlServer.Dts.Runtime.Connections, ByVal serviceProvider As System.IServiceProvider, ByVal connectionService As Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService, ByVal variableService As Microsoft.SqlServer.Dts.Runtime.Design.IDtsVariableService)

        mConnectionString = String.Empty

        ' The indicator is hidden at the end of the constructor, and errors in both Try blocks are
        ' caught, so that hide is still reached.
        ShowLoading("DevExpress.XtraBars", "")

        Try
            ' The skin and form skinning are set up before InitializeComponent creates the
            ' controls.
            DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Black"
            DevExpress.Skins.SkinManager.EnableFormSkins()
            DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()
        Catch ex As Exception
        End Try

        InitializeComponent()

        Try
            IsFreeTask = False
            mTaskHost = taskHost
            mConnections = connections
            mServiceProvider = serviceProvider
            mConnectionService = connectionService
            mDtsVariableService = variableService
            ' This must come after the field assignments, because it is built from mConnections,
            ' mServiceProvider and mConnectionService.
            keyForm = New ZENMEFEN.TaskFactory.CreateSecretKeyForm(mConnections, mServiceProvider, mConnectionService)
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
        End Try

        HideLoading()

    End Sub

#Region " Methods "
    Private Sub LoadPGPActionComboBox()

        'Populate the actions dropdown with the various PGPHost actions
        If ActionLookupEdit.Properties.DataSource Is Nothing Then

            Dim actions As New List(Of ListItem)

            For Each action As Object In System.Enum.GetValues(GetType(ZENMEFEN.TaskFactory.Enums.PGPTaskActionEnum))
                ' Underscores in the enum name become spaces for display, so a member named A_B is
                ' shown as "A B" while its enum value is kept.
                actions.Add(New ListItem With {.Value = action, .Text = System.Enum.GetName(GetType(ZENMEFEN.TaskFactory.Enums.PGPTaskActionEnum), action).Replace("_", " ")})
            Next

            ActionLookupEdit.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Value"))
            ActionLookupEdit.Properties.Columns(0).Visible = False
            ActionLookupEdit.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Text"))
            ActionLookupEdit.Properties.Columns(1).Caption = "Action"

            ActionLookupEdit.Properties.DisplayMember = "Text"
            ActionLookupEdit.Properties.ValueMember = "Value"

            ActionLookupEdit.Properties.DataSource = actions

        End If

    End Sub

    Private Sub LoadPublicKeysIntoChecklist(ByVal fileName As String)

        ' The list is cleared first, so loading another key file replaces the entries instead of
        ' adding to them.
        EncryptionKeyCheckedListbox.Items.Clear()

        Dim keys As Dictionary(Of Long, String) = PGPMethods.GetPublicKeysListFromFile(fileName)

        For Each key As KeyValuePair(Of Long, String) In keys
            ' The key id becomes the item value and the text from the file becomes its label.
            EncryptionKeyCheckedListbox.Items.Add(key.Key, key.Value)
        Next

    End Sub

    Private Sub LoadSecretKeysIntoList(ByVal fileName As String, ByVal lookupEdit As LookUpEdit)

        Try
            ' Columns are cleared because this method may fill the same control more than once.
            lookupEdit.Properties.Columns.Clear()

            Dim keys As Dictionary(Of Long, String) = PGPMethods.GetSecretKeysListFromFile(fileName)

            Dim keyList As New List(Of ListItem)

            For Each key As KeyValuePair(Of Long, String) In keys
                keyList.Add(New ListItem With {.Value = key.Key, .Text = key.Value})
            Next

            lookupEdit.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Value"))
            lookupEdit.Properties.Columns(0).Visible = False
            lookupEdit.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Text"))
            lookupEdit.Properties.Columns(1).Caption = "Select Key"
            lookupEdit.Properties.DisplayMember = "Text"
            lookupEdit.Properties.ValueMember = "Value"

            lookupEdit.Properties.DataSource = keyList

        Catch ex As Exception
            ' Columns cleared before an error stay cleared.
            MessageHandler.ShowErrorMessage(ex, "Error", Nothing, False)
        End Try
    End Sub

#End Region

End Class
End Namespace
