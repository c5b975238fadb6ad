' Design-time editor for a PGP task, with decryption, signing and verification sections. Each
' section's IsVariable checkbox switches its combo box between listing variables and listing file
' connection managers. Each combo box's selection handler reads the checkbox at that moment to
' decide how the selection is read. mTaskHost and mConnections are shared by every handler and
' supply the variables, the variable dispenser and the connections. PGPTaskUI implements
' IDtsTaskUI: Initialize must run before GetView, because GetView builds a new PGPTaskForm from
' the host, connections and services captured in Initialize.
Imports DevExpress.XtraEditors
Imports ZENMEFEN.TaskFactory.PGPTask.UI

Namespace PGPTask.UI
Partial Public Class PGPTaskForm
    Inherits ZENMEFEN.TaskFactory.BaseForm

#Region "Fields"

    ''' <summary>
    ''' Supplies Variables for the variable lists, VariableDispenser for reading a variable's value
    ''' when resolving a key ring path, and the context for the expressions window.
    ''' </summary>
    Private mTaskHost As Microsoft.SqlServer.Dts.Runtime.TaskHost
    ''' <summary>
    ''' Source for the connection manager lists, and for turning a chosen connection name into a
    ''' file path in the signature key ring handler.
    ''' </summary>
    Private mConnections As Microsoft.SqlServer.Dts.Runtime.Connections

#End Region

    ''' <summary>
    ''' Enabled only while SignatureDestinationIncludeFileData is checked; see the handler at the
    ''' end of the form class.
    ''' </summary>
    Friend WithEvents SignatureDestinationOutputAsAscii As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents SignaturePrivateKeyFileLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SignaturePrivateKeyRingIsVariable As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents SignaturePrivateKeyFileCombobox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents SignatureDestinationIncludeFileData As DevExpress.XtraEditors.CheckEdit
    ''' <summary>
    ''' Filled by LoadSecretKeysIntoList only after the signature key ring selection resolves to a
    ''' non-empty path.
    ''' </summary>
    Friend WithEvents SignaturePrivateKeyLookupEdit As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents VerifyPublicKeyRingFileLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents VerifyPublicKeyRingIsVariable As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents VerifyPublicKeyRingFileCombobox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents VerifySourceFileLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents VerifySourceFileIsVariable As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents VerifySourceFileCombobox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents VerifySignatureFileLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents VerifySignatureFileIsVariable As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents VerifySignatureFileCombobox As DevExpress.XtraEditors.ComboBoxEdit
    ''' <summary>
    ''' Variable-only combo box; its selection is read with TypeCode.Boolean, and it has no
    ''' connection manager mode.
    ''' </summary>
    Friend WithEvents VerifyResultsVariableCombobox As DevExpress.XtraEditors.ComboBoxEdit
    ''' <summary>
    ''' Controls the Enabled state of the decryption signature IsVariable checkbox and combo box.
    ''' </summary>
    Friend WithEvents DecryptionVerifySignatureCheckbox As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents DecryptionVerifySignatureFileLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DecryptionVerifySignatureIsVariable As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents DecryptionVerifySignatureCombobox As DevExpress.XtraEditors.ComboBoxEdit

#Region "Control Events"

#Region "Decryption Events"

    Private Sub DecryptionDestinationIsVariable_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DecryptionDestinationIsVariable.CheckedChanged
        Try
            ' Passes False for createFlatFileConnections. The two destination handlers do this;
            ' the source, key ring and signature file handlers rely on the default True.
            LoadConnectionManagersOrVariables(DecryptionDestinationIsVariable.Checked, DecryptionDestinationFileLabel, DecryptionDestinationFileCombobox, False)
        Catch ex As Exception
            ' Handlers that use a Try block send the exception message to ShowErrorMessage, so a
            ' failing helper shows a dialog rather than leaving the event handler with an
            ' exception.
            ZENMEFEN.TaskFactory.MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    Private Sub DecryptionPrivateRingIsVariable_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DecryptionPrivateRingIsVariable.CheckedChanged
        Try
            ' The label and combo box names differ (PrivateRing versus PrivateKey), but they are
            ' the pair for the decryption key ring.
            LoadConnectionManagersOrVariables(DecryptionPrivateRingIsVariable.Checked, DecryptionPrivateRingFileLabel, DecryptionPrivateKeyFileCombobox)
        Catch ex As Exception
            ZENMEFEN.TaskFactory.MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    Private Sub DecryptionSourceFileCombobox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DecryptionSourceFileCombobox.SelectedIndexChanged
        Try
            ' Same pattern in every file selection handler. The IsVariable checkbox is read at
            ' selection time, so the selection is read according to the current mode. The returned
            ' name is not kept here.
            If DecryptionSourceFileIsVariable.Checked = False Then
                GetFileConnectionSelection(DecryptionSourceFileCombobox)
            Else
                GetVariableSelection(DecryptionSourceFileCombobox)
            End If
        Catch ex As Exception
            ZENMEFEN.TaskFactory.MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    Private Sub DecryptionDestinationFileCombobox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DecryptionDestinationFileCombobox.SelectedIndexChanged
        Try
            If DecryptionDestinationIsVariable.Checked = False Then
                GetFileConnectionSelection(DecryptionDestinationFileCombobox)
            Else
                GetVariableSelection(DecryptionDestinationFileCombobox)
            End If
        Catch ex As Exception
            ZENMEFEN.TaskFactory.MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    Private Sub DecryptionPrivateKeyFileCombobox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DecryptionPrivateKeyFileCombobox.SelectedIndexChanged
        Try

            ' Checks the key ring mode rather than the source or destination mode; each combo box
            ' is tied to its own checkbox.
            If DecryptionPrivateRingIsVariable.Checked = False Then
                GetFileConnectionSelection(DecryptionPrivateKeyFileCombobox)
            Else
                GetVariableSelection(DecryptionPrivateKeyFileCombobox)
            End If
        Catch ex As Exception
            ZENMEFEN.TaskFactory.MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

#End Region

#Region "Signature Events"

    ''' <summary>
    ''' Resolves the chosen key ring to a file path and lists its secret keys. In variable mode, the
    ''' variable's value is the path. In connection mode, the connection manager's file is the path.
    ''' For example, if no entry is chosen, both helpers return a zero-length name, keyRingPath
    ''' stays empty and the lookup keeps whatever it held before.
    ''' </summary>
    Private Sub SignaturePrivateKeyFileCombobox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SignaturePrivateKeyFileCombobox.SelectedIndexChanged
        Try
            ' Starts empty so that either branch can leave it untouched and the final length check
            ' skips the load.
            Dim keyRingPath As String = String.Empty
            If SignaturePrivateKeyRingIsVariable.Checked Then
                Dim variableName As String = GetVariableSelection(SignaturePrivateKeyFileCombobox)

                If variableName.Length > 0 Then
                    ' Reads the variable's value at design time through the dispenser. ToString
                    ' turns whatever type it holds into the path string.
                    Dim variable As Object = ZENMEFEN.TaskFactory.SharedMethods.GetVariable(mTaskHost.VariableDispenser, variableName)
                    keyRingPath = variable.ToString()
                End If
            Else
                Dim connName As String = GetFileConnectionSelection(SignaturePrivateKeyFileCombobox)
                If connName.Length > 0 Then
                    ' The returned string is the file path of the named file connection manager,
                    ' not the connection name itself.
                    keyRingPath = ZENMEFEN.TaskFactory.SharedMethods.GetFileConnectionManager(mConnections, connName)
                End If
            End If

            ' Only a non-empty path reaches LoadSecretKeysIntoList; changing the mode alone never
            ' refreshes the key list.
            If keyRingPath.Length > 0 Then
                LoadSecretKeysIntoList(keyRingPath, SignaturePrivateKeyLookupEdit)
            End If
        Catch ex As Exception
            ZENMEFEN.TaskFactory.MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    Private Sub SignatureSourceFileIsVariable_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SignatureSourceFileIsVariable.CheckedChanged
        Try
            LoadConnectionManagersOrVariables(SignatureSourceFileIsVariable.Checked, SignatureSourceFileLabel, SignatureSourceFileCombobox)
        Catch ex As Exception
            ZENMEFEN.TaskFactory.MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Shared by every IsVariable handler. It relabels the section and reloads the same combo box,
    ''' so the combo box's items always match the checkbox that last changed. The optional flag is
    ''' passed only to the connection manager loader.
    ''' </summary>
    Private Sub LoadConnectionManagersOrVariables(ByVal isVariable As Boolean, ByVal fileLabel As LabelControl, ByVal comboBox As ComboBoxEdit, Optional ByVal createFlatFileConnections As Boolean = True)
        If isVariable Then
            fileLabel.Text = "Select variable:"
            ' String.Empty is passed as the second argument to both loaders.
            LoadStringVariablesIntoComboBox(comboBox, String.Empty, mTaskHost.Variables)
        Else
            fileLabel.Text = "Select connection manager:"
            ' createFlatFileConnections defaults to True; only callers that pass False change it.
            LoadFileConnectionManagers(comboBox, mConnections, String.Empty, createFlatFileConnections)
        End If
    End Sub
    Private Sub SignatureDestinationFileIsVariable_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SignatureDestinationFileIsVariable.CheckedChanged
        Try
            LoadConnectionManagersOrVariables(SignatureDestinationFileIsVariable.Checked, SignatureDestinationFileLabel, SignatureDestinationFileCombobox, False)
        Catch ex As Exception
            ZENMEFEN.TaskFactory.MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Reloads only the key ring combo box. SignaturePrivateKeyLookupEdit is refilled later, when
    ''' an entry is selected in that combo box.
    ''' </summary>
    Private Sub SignaturePrivateKeyRingIsVariable_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SignaturePrivateKeyRingIsVariable.CheckedChanged
        Try
            LoadConnectionManagersOrVariables(SignaturePrivateKeyRingIsVariable.Checked, SignaturePrivateKeyFileLabel, SignaturePrivateKeyFileCombobox)
        Catch ex As Exception
            ZENMEFEN.TaskFactory.MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    Private Sub SignatureSourceFileCombobox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SignatureSourceFileCombobox.SelectedIndexChanged
        Try
            If SignatureSourceFileIsVariable.Checked = False Then
                GetFileConnectionSelection(SignatureSourceFileCombobox)
            Else
                GetVariableSelection(SignatureSourceFileCombobox)
            End If
        Catch ex As Exception
            ZENMEFEN.TaskFactory.MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub
    Private Sub SignatureDestinationFileCombobox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SignatureDestinationFileCombobox.SelectedIndexChanged
        Try
            If SignatureDestinationFileIsVariable.Checked = False Then
                GetFileConnectionSelection(SignatureDestinationFileCombobox)
            Else
                GetVariableSelection(SignatureDestinationFileCombobox)
            End If
        Catch ex As Exception
            ZENMEFEN.TaskFactory.MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub
#End Region

#Region "Verify Events"

    Private Sub VerifySourceFileIsVariable_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles VerifySourceFileIsVariable.CheckedChanged
        Try
            LoadConnectionManagersOrVariables(VerifySourceFileIsVariable.Checked, VerifySourceFileLabel, VerifySourceFileCombobox)
        Catch ex As Exception
            ZENMEFEN.TaskFactory.MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    Private Sub VerifySignatureFileIsVariable_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles VerifySignatureFileIsVariable.CheckedChanged
        Try
            LoadConnectionManagersOrVariables(VerifySignatureFileIsVariable.Checked, VerifySignatureFileLabel, VerifySignatureFileCombobox)
        Catch ex As Exception
            ZENMEFEN.TaskFactory.MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Its Handles clause attaches it to the Verify public key ring checkbox, so it updates the
    ''' Verify controls despite its method name.
    ''' </summary>
    Private Sub SignaturePublicKeyRingIsVariable_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles VerifyPublicKeyRingIsVariable.CheckedChanged
        Try
            LoadConnectionManagersOrVariables(VerifyPublicKeyRingIsVariable.Checked, VerifyPublicKeyRingFileLabel, VerifyPublicKeyRingFileCombobox)
        Catch ex As Exception
            ZENMEFEN.TaskFactory.MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    Private Sub VerifySourceFileCombobox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles VerifySourceFileCombobox.SelectedIndexChanged
        Try
            If VerifySourceFileIsVariable.Checked = False Then
                GetFileConnectionSelection(VerifySourceFileCombobox)
            Else
                GetVariableSelection(VerifySourceFileCombobox)
            End If
        Catch ex As Exception
            ZENMEFEN.TaskFactory.MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    Private Sub VerifySignatureFileCombobox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles VerifySignatureFileCombobox.SelectedIndexChanged
        Try
            If VerifySignatureFileIsVariable.Checked = False Then
                GetFileConnectionSelection(VerifySignatureFileCombobox)
            Else
                GetVariableSelection(VerifySignatureFileCombobox)
            End If
        Catch ex As Exception
            ZENMEFEN.TaskFactory.MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    Private Sub VerifyPublicKeyRingFileCombobox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles VerifyPublicKeyRingFileCombobox.SelectedIndexChanged
        Try
            If VerifyPublicKeyRingIsVariable.Checked = False Then
                GetFileConnectionSelection(VerifyPublicKeyRingFileCombobox)
            Else
                GetVariableSelection(VerifyPublicKeyRingFileCombobox)
            End If
        Catch ex As Exception
            ZENMEFEN.TaskFactory.MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub
    Private Sub VerifyResultsVariableCombobox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles VerifyResultsVariableCombobox.SelectedIndexChanged
        Try
            ' Reads the selection with TypeCode.Boolean as the second argument, unlike the other
            ' selection handlers, which pass only the combo box.
            GetVariableSelection(VerifyResultsVariableCombobox, TypeCode.Boolean)
        Catch ex As Exception
            ZENMEFEN.TaskFactory.MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub


#End Region

#Region "Buttons"

    Private Sub ExpressionsButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExpressionsButton.Click
        Try
            ' Opens the expressions window for the same TaskHost that the rest of the form reads
            ' variables from.
            ShowExpressionsWindow(mTaskHost)
        Catch ex As Exception
            ZENMEFEN.TaskFactory.MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    Private Sub GenerateKeyButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles GenerateKeyButton.Click
        Try
            ' ShowDialog is modal, so this handler returns only after keyForm is closed.
            keyForm.ShowDialog()
        Catch ex As Exception
            ZENMEFEN.TaskFactory.MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

#End Region
#End Region

    ''' <summary>
    ''' Has no Try block because it only toggles Enabled. Unchecking disables the IsVariable
    ''' checkbox and combo box but leaves their current values in place.
    ''' </summary>
    Private Sub DecryptionVerifySignatureCheckbox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DecryptionVerifySignatureCheckbox.CheckedChanged
        DecryptionVerifySignatureIsVariable.Enabled = DecryptionVerifySignatureCheckbox.Checked
        DecryptionVerifySignatureCombobox.Enabled = DecryptionVerifySignatureCheckbox.Checked
    End Sub

    Private Sub DecryptionVerifySignatureIsVariable_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DecryptionVerifySignatureIsVariable.CheckedChanged
        Try
            LoadConnectionManagersOrVariables(DecryptionVerifySignatureIsVariable.Checked, DecryptionVerifySignatureFileLabel, DecryptionVerifySignatureCombobox)
        Catch ex As Exception
            ZENMEFEN.TaskFactory.MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    Private Sub DecryptionVerifySignatureCombobox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DecryptionVerifySignatureCombobox.SelectedIndexChanged
        Try
            If DecryptionVerifySignatureIsVariable.Checked = False Then
                GetFileConnectionSelection(DecryptionVerifySignatureCombobox)
            Else
                GetVariableSelection(DecryptionVerifySignatureCombobox)
            End If
        Catch ex As Exception
            ZENMEFEN.TaskFactory.MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Unchecking also clears the ASCII option, so the form never keeps ASCII output set while file
    ''' data is excluded. For example, if both boxes are checked and file data is then unchecked,
    ''' ASCII becomes disabled and unchecked. Re-checking file data re-enables ASCII but leaves it
    ''' unchecked.
    ''' </summary>
    Private Sub SignatureDestinationIncludeFileData_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SignatureDestinationIncludeFileData.CheckedChanged
        If SignatureDestinationIncludeFileData.Checked Then
            SignatureDestinationOutputAsAscii.Enabled = True
        Else
            SignatureDestinationOutputAsAscii.Enabled = False
            SignatureDestinationOutputAsAscii.Checked = False
        End If
    End Sub


End Class

''' <summary>
''' Bridge between the SSIS designer and PGPTaskForm. It stores what Initialize receives and passes
''' it to each new form.
''' </summary>
Public Class PGPTaskUI
    Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI

    ''' <summary>
    ''' Assigned in Initialize and passed unchanged to PGPTaskForm in GetView; the same holds for
    ''' the four fields below.
    ''' </summary>
    Private _taskHost As Microsoft.SqlServer.Dts.Runtime.TaskHost
    Private _connections As Microsoft.SqlServer.Dts.Runtime.Connections
    Private _serviceProvider As IServiceProvider
    Private _connectionService As Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService
    Private _dtsVariableService As Microsoft.SqlServer.Dts.Runtime.Design.IDtsVariableService

    ''' <summary>
    ''' Empty body: no work is done when the designer deletes the task.
    ''' </summary>
    Public Sub Delete(ByVal parentWindow As System.Windows.Forms.IWin32Window) Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI.Delete
    End Sub

    ''' <summary>
    ''' Builds a new form on each call from the stored fields. If Initialize has not run, every
    ''' argument is Nothing.
    ''' </summary>
    Public Function GetView() As System.Windows.Forms.ContainerControl Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI.GetView
        Return New PGPTaskForm(_taskHost, _connections, _serviceProvider, _connectionService, _dtsVariableService)
    End Function

    ''' <summary>
    ''' Looks up the connection and variable services from the designer's service provider. TryCast
    ''' gives Nothing when a service is absent instead of throwing a cast error.
    ''' </summary>
    Public Sub Initialize(ByVal taskHost As Microsoft.SqlServer.Dts.Runtime.TaskHost, ByVal serviceProvider As System.IServiceProvider) Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI.Initialize
        _taskHost = taskHost
        _serviceProvider = serviceProvider
        Dim connectionService As Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService = TryCast(serviceProvider.GetService(GetType(Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService)), Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService)
        _dtsVariableService = TryCast(_serviceProvider.GetService(GetType(Microsoft.SqlServer.Dts.Runtime.Design.IDtsVariableService)), Microsoft.SqlServer.Dts.Runtime.Design.IDtsVariableService)
        _connectionService = connectionService
        ' The connections are taken from the connection service once, here, and the same
        ' collection is passed to each form that GetView creates.
        _connections = connectionService.GetConnections()
    End Sub

    ''' <summary>
    ''' Brackets are needed because New is a keyword; the method body is empty.
    ''' </summary>
    Public Sub [New](ByVal parentWindow As System.Windows.Forms.IWin32Window) Implements Microsoft.SqlServer.Dts.Runtime.Design.IDtsTaskUI.New
    End Sub

End Class

End Namespace
