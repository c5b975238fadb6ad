' Designer editing for a PGP task. For each file the task uses (signature source and destination,
' private and public key rings, files to verify, a signature checked during decryption), the form
' lets the user pick either a file connection manager or a package variable. The host calls
' Initialize on PGPTaskUI first, which keeps the task host, the service provider, the connection
' and variable services and the current connections; GetView then builds a fresh form from that
' stored state. In the form, ticking or clearing an "is variable" check box refills its combo box
' with variables or connection managers, and picking an item runs the connection or variable
' lookup that matches the same check box. All handlers except the two that only toggle Enabled
' catch exceptions and show the message instead of letting them reach the designer.
Imports System.IO
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Runtime.Design
Imports System.Windows.Forms
Imports DevExpress.XtraEditors
Imports ZENMEFEN.PGPTask
Imports ZENMEFEN.TaskFactory.PGPTask.BusinessObjects

Namespace PGPTask.UI
#Region " PGPTaskForm "
Partial Public Class PGPTaskForm
    Inherits BaseForm

#Region " Properities "

    ''' <summary>
    ''' Task host whose Variables collection feeds every variable list, reached through DtsContainer
    ''' in PopulateFileOrVariableComboBox.
    ''' </summary>
    Dim taskHost As TaskHost
    ''' <summary>
    ''' Connection collection handed to LoadFileConnectionManagers whenever a check box switches a
    ''' picker to connection-manager mode.
    ''' </summary>
    Dim connections As Connections

#End Region

#Region " Declarations "

    ''' <summary>
    ''' Controls are declared WithEvents so the Handles clauses below can attach to them. Each
    ''' IsVariable check box is paired with a label and a combo box, and its state decides what that
    ''' combo box lists and how a selection in it is read.
    ''' </summary>
    Friend WithEvents SignatureSourceFileIsVariable As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents SignatureSourceFileCombobox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents SignatureDestinationOutputAsAscii As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents SignaturePrivateKeyFileLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SignaturePrivateKeyRingIsVariable As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents SignaturePrivateKeyFileCombobox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents SignatureDestinationIncludeFileData As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents VerifyPublicKeyRingFileLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents VerifyPublicKeyRingIsVariable As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents VerifyPublicKeyRingFileCombobox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents VerifySourceFileLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents VerifySourceFileIsVariable As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents VerifySourceFileCombobox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents VerifySignatureFileLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents VerifySignatureFileIsVariable As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents VerifySignatureFileCombobox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents VerifyResultsVariableCombobox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents DecryptionVerifySignatureCheckbox As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents DecryptionVerifySignatureFileLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DecryptionVerifySignatureIsVariable As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents DecryptionVerifySignatureCombobox As DevExpress.XtraEditors.ComboBoxEdit

#End Region

#Region " Methods "

    ''' <summary>
    ''' Shared worker for every mode switch: it relabels the prompt so the user knows which kind of
    ''' item the list holds, then refills the given combo box from one of two sources.
    ''' loadConnectionManagers is forwarded only in the connection-manager branch, so it has no
    ''' effect when displayVariables is True.
    ''' </summary>
    Private Sub PopulateFileOrVariableComboBox(ByVal displayVariables As Boolean, ByVal directionLabel As LabelControl, ByVal source As ComboBoxEdit, Optional ByVal loadConnectionManagers As Boolean = True)
        If displayVariables Then
            ' Variable selected - Locate available variables with corresponding datatype
            directionLabel.Text = "Select variable:"
            ' The variable list comes from the task host's own collection, reached by casting the
            ' host to DtsContainer.
            LoadStringVariablesIntoComboBox(source, String.Empty, DirectCast(taskHost, DtsContainer).Variables)
        Else
            ' Connection manager selected - Locate file connection manager
            directionLabel.Text = "Select connection manager:"
            ' The connection-manager list is drawn from the connections field, not queried again
            ' here.
            LoadFileConnectionManagers(source, connections, String.Empty, loadConnectionManagers)
        End If
    End Sub

#End Region

#Region " Control Procedures "

    ''' <summary>
    ''' The destination switch passes False for loadConnectionManagers, while every other mode
    ''' switch in this file passes True. The flag only matters when the box is cleared and
    ''' connection managers are listed.
    ''' </summary>
    Private Sub SignatureDestinationFileIsVariable_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SignatureDestinationFileIsVariable.CheckedChanged
        Try
            PopulateFileOrVariableComboBox(SignatureDestinationFileIsVariable.Checked, SignatureDestinationFileLabel, SignatureDestinationFileCombobox, False)

        Catch ex As Exception
            ' Errors become a message box, so a failed refill leaves the form open and usable.
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    Private Sub SignaturePrivateKeyRingIsVariable_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SignaturePrivateKeyRingIsVariable.CheckedChanged
        Try
            PopulateFileOrVariableComboBox(SignaturePrivateKeyRingIsVariable.Checked, SignaturePrivateKeyFileLabel, SignaturePrivateKeyFileCombobox, True)

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Each selection handler reads its paired check box at the moment of selection. The lookup
    ''' therefore matches whatever list PopulateFileOrVariableComboBox last loaded, as long as the
    ''' check box has not been toggled without its CheckedChanged handler running.
    ''' </summary>
    Private Sub SignatureSourceFileCombobox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SignatureSourceFileCombobox.SelectedIndexChanged
        Try
            If Not SignatureSourceFileIsVariable.Checked Then
                GetSelectedConnectionFromComboBox(SignatureSourceFileCombobox)
            Else
                GetSelectedVariableFromComboBox(SignatureSourceFileCombobox)
            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Same routing as the source picker: a cleared box means the item is a connection manager, a
    ''' ticked box means it is a variable.
    ''' </summary>
    Private Sub SignatureDestinationFileCombobox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SignatureDestinationFileCombobox.SelectedIndexChanged
        Try
            If Not SignatureDestinationFileIsVariable.Checked Then
                GetSelectedConnectionFromComboBox(SignatureDestinationFileCombobox)
            Else
                GetSelectedVariableFromComboBox(SignatureDestinationFileCombobox)
            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' The verify pickers follow the same switch-and-refill pattern as the signature pickers, each
    ''' with its own label and combo box.
    ''' </summary>
    Private Sub VerifySourceFileIsVariable_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles VerifySourceFileIsVariable.CheckedChanged
        Try
            PopulateFileOrVariableComboBox(VerifySourceFileIsVariable.Checked, VerifySourceFileLabel, VerifySourceFileCombobox, True)

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    Private Sub VerifySignatureFileIsVariable_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles VerifySignatureFileIsVariable.CheckedChanged
        Try
            PopulateFileOrVariableComboBox(VerifySignatureFileIsVariable.Checked, VerifySignatureFileLabel, VerifySignatureFileCombobox, True)

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    Private Sub VerifyPublicKeyRingIsVariable_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles VerifyPublicKeyRingIsVariable.CheckedChanged
        Try
            PopulateFileOrVariableComboBox(VerifyPublicKeyRingIsVariable.Checked, VerifyPublicKeyRingFileLabel, VerifyPublicKeyRingFileCombobox, True)

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' The item is looked up as a connection or a variable, depending on the paired check box.
    ''' </summary>
    Private Sub VerifySourceFileCombobox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles VerifySourceFileCombobox.SelectedIndexChanged
        Try
            If Not VerifySourceFileIsVariable.Checked Then
                GetSelectedConnectionFromComboBox(VerifySourceFileCombobox)
            Else
                GetSelectedVariableFromComboBox(VerifySourceFileCombobox)
            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    Private Sub VerifySignatureFileCombobox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles VerifySignatureFileCombobox.SelectedIndexChanged
        Try
            If Not VerifySignatureFileIsVariable.Checked Then
                GetSelectedConnectionFromComboBox(VerifySignatureFileCombobox)
            Else
                GetSelectedVariableFromComboBox(VerifySignatureFileCombobox)
            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' The public key ring can also come from a variable, so it routes through the same two
    ''' lookups.
    ''' </summary>
    Private Sub VerifyPublicKeyRingFileCombobox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles VerifyPublicKeyRingFileCombobox.SelectedIndexChanged
        Try
            If Not VerifyPublicKeyRingIsVariable.Checked Then
                GetSelectedConnectionFromComboBox(VerifyPublicKeyRingFileCombobox)
            Else
                GetSelectedVariableFromComboBox(VerifyPublicKeyRingFileCombobox)
            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' The results target has no mode switch; it is always treated as a variable. Unlike the file
    ''' pickers, which call the lookup without a type code, it passes TypeCode.Boolean.
    ''' </summary>
    Private Sub VerifyResultsVariableCombobox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles VerifyResultsVariableCombobox.SelectedIndexChanged
        Try
            GetSelectedVariableFromComboBox(VerifyResultsVariableCombobox, TypeCode.Boolean)
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the expressions window against the task host itself. Errors are reported like the
    ''' other handlers.
    ''' </summary>
    Private Sub ExpressionsButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExpressionsButton.Click
        Try
            ShowExpressionsWindow(taskHost)
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Opens keyForm as a modal dialog. Any exception it raises is caught and shown, not passed on.
    ''' </summary>
    Private Sub GenerateKeyButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GenerateKeyButton.Click
        Try
            Dim result As DialogResult = keyForm.ShowDialog()
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' The signature picker and its mode switch are usable only while verification during
    ''' decryption is ticked. This handler has no Try block; it only sets Enabled flags.
    ''' </summary>
    Private Sub DecryptionVerifySignatureCheckbox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DecryptionVerifySignatureCheckbox.CheckedChanged
        DecryptionVerifySignatureIsVariable.Enabled = DecryptionVerifySignatureCheckbox.Checked
        DecryptionVerifySignatureCombobox.Enabled = DecryptionVerifySignatureCheckbox.Checked
    End Sub

    ''' <summary>
    ''' Refills the decryption signature list. If the picker is disabled, it can still be refilled
    ''' programmatically.
    ''' </summary>
    Private Sub DecryptionVerifySignatureIsVariable_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DecryptionVerifySignatureIsVariable.CheckedChanged
        Try
            PopulateFileOrVariableComboBox(DecryptionVerifySignatureIsVariable.Checked, DecryptionVerifySignatureFileLabel, DecryptionVerifySignatureCombobox, True)

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' The selection is read with the same connection-or-variable routing as the other file
    ''' pickers.
    ''' </summary>
    Private Sub DecryptionVerifySignatureCombobox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DecryptionVerifySignatureCombobox.SelectedIndexChanged
        Try
            If Not DecryptionVerifySignatureIsVariable.Checked Then
                GetSelectedConnectionFromComboBox(DecryptionVerifySignatureCombobox)
            Else
                GetSelectedVariableFromComboBox(DecryptionVerifySignatureCombobox)
            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' ASCII output is offered only when file data is included. Example: with both boxes ticked,
    ''' clearing include-file-data disables and clears ASCII; ticking it again re-enables ASCII but
    ''' leaves it cleared, so the user must choose it again.
    ''' </summary>
    Private Sub SignatureDestinationIncludeFileData_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SignatureDestinationIncludeFileData.CheckedChanged
        If SignatureDestinationIncludeFileData.Checked = True Then
            SignatureDestinationOutputAsAscii.Enabled = True
        Else
            SignatureDestinationOutputAsAscii.Enabled = False
            SignatureDestinationOutputAsAscii.Checked = False
        End If
    End Sub

#End Region

End Class

#End Region

#Region " PGPTaskUI "
''' <summary>
''' Design-time entry point the host designer talks to through IDtsTaskUI. It holds no UI itself and
''' only passes host state to PGPTaskForm.
''' </summary>
Public Class PGPTaskUI
    Implements IDtsTaskUI

#Region " Properties "

    ''' <summary>
    ''' State is captured once in Initialize and forwarded unchanged to every form that GetView
    ''' creates.
    ''' </summary>
    Dim taskHost As TaskHost
    Dim connections As Connections
    Dim connectionService As IDtsConnectionService
    Dim serviceProvider As IServiceProvider
    Dim variableService As IDtsVariableService

#End Region

#Region " IDtsTaskUI Members "

    ''' <summary>
    ''' Delete and New are left empty, so no cleanup or default setup happens on this side.
    ''' </summary>
    Public Sub Delete(ByVal parentWindow As Windows.Forms.IWin32Window) Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI.Delete
    End Sub

    Public Function GetView() As System.Windows.Forms.ContainerControl Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI.GetView
        ' A new form is built on each call, so nothing is reused from an earlier view. Initialize
        ' must run first, or every argument passed here is Nothing.
        Return New PGPTaskForm(taskHost, connections, serviceProvider, connectionService, variableService)
    End Function

    Public Sub Initialize(ByVal taskHost As Microsoft.SqlServer.Dts.Runtime.TaskHost, ByVal serviceProvider As System.IServiceProvider) Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI.Initialize
        Me.taskHost = taskHost
        Me.serviceProvider = serviceProvider
        ' Services are fetched by type. TryCast yields Nothing when the provider has no such
        ' service or returns an object of another type.
        Dim srv As System.Object = serviceProvider.GetService(GetType(IDtsConnectionService))
        variableService = TryCast(Me.serviceProvider.GetService(GetType(Design.IDtsVariableService)), Design.IDtsVariableService)
        Me.connectionService = TryCast(srv, IDtsConnectionService)
        ' The connections are read at once, so the provider must supply an IDtsConnectionService.
        ' The variable service may be Nothing and is passed on as is.
        Me.connections = Me.connectionService.GetConnections()
    End Sub

    ''' <summary>
    ''' The brackets let the interface member named New be declared even though New is a keyword.
    ''' </summary>
    Public Sub [New](ByVal parentWindow As Windows.Forms.IWin32Window) Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI.[New]

    End Sub

#End Region

End Class
#End Region

End Namespace
