' Saves the PGP task editor's settings into the task and responds to changes in its file, variable
' and key-ring pickers. SaveTaskSettings reads the chosen action and writes only that action's
' property set onto Executable through SharedMethods.SetValue. The combobox handlers pass the
' selection through GetSelectedVariable or GetSelectedFileConnection. Those two turn the special
' "create new" entries into calls to the design environment's variable or connection services, and
' they reject file connections whose usage type is not File Exists or Create File. The key-ring
' handlers then resolve the choice to a file path and load public or private keys from it, while
' the checkbox handlers switch a combobox between variable and connection mode; each handler
' catches exceptions and shows them as messages.
Imports ZENMEFEN.TaskFactory.Enums

Namespace PGPTask.UI
Partial Public Class PGPTaskForm
    Inherits BaseForm

#Region "Class Level Private Variables"
#End Region

#Region "Form Loading"

#End Region

#Region "Control Events"

    ''' <summary>
    ''' Property names such as SourceFile, DestinationFile, Password and SelectedKeys are shared
    ''' between actions, so saving one action overwrites whatever another action stored under the
    ''' same name.
    ''' </summary>
    Private Sub SaveTaskSettings()
        ' The action comes from the first column of the lookup edit's current row and is converted
        ' implicitly to the enum, so column 0 must hold the enum value.
        Dim action As PGPTaskActionEnum = ActionLookupEdit.GetColumnValue(ActionLookupEdit.Properties.Columns(0))

        ' TaskAction is written before the Select Case, so it is stored even for an action that
        ' has no case below.
        SharedMethods.SetValue(Executable, "TaskAction", action)

        Select Case action
            Case PGPTaskActionEnum.Encrypt_File
                SharedMethods.SetValue(Executable, "SourceFileIsVariable", EncryptionSourceStoredInVariableCheckbox.Checked)
                ' SelectedItem is stored directly rather than through GetSelectedVariable or
                ' GetSelectedFileConnection, so the saved value is the item object the combobox
                ' currently holds, or Nothing when no item is selected.
                SharedMethods.SetValue(Executable, "SourceFile", EncryptionSourceFileCombobox.SelectedItem)
                SharedMethods.SetValue(Executable, "SourceFileIsSigned", EncryptionSourceFileSignedCheckbox.Checked)
                SharedMethods.SetValue(Executable, "DestinationFile", EncryptionDestinationFileCombobox.SelectedItem)
                SharedMethods.SetValue(Executable, "DestinationFileIsVariable", EncryptionDestinationStoredInVariable.Checked)
                SharedMethods.SetValue(Executable, "PublicKeyRing", EncryptionPublicKeyFileCombobox.SelectedItem)
                SharedMethods.SetValue(Executable, "PublicKeyRingIsVariable", EncryptionPublicKeyStoredInVariable.Checked)
                ' For encryption, SelectedKeys is the semicolon-joined list built by
                ' GetSelectedKeys; the signature case stores a single lookup value under the same
                ' name.
                SharedMethods.SetValue(Executable, "SelectedKeys", GetSelectedKeys(EncryptionKeyCheckedListbox))
                SharedMethods.SetValue(Executable, "OverwriteExistingFile", EncryptionOverwriteDestination.Checked)
                SharedMethods.SetValue(Executable, "OutputAsAscii", EncryptionOutputAsAsciiCheckbox.Checked)
                SharedMethods.SetValue(Executable, "UseOldFormat", EncryptionUseOldFormatCheckbox.Checked)
                SharedMethods.SetValue(Executable, "RemoveSource", EncryptionRemoveSourceFileCheckbox.Checked)
            Case PGPTaskActionEnum.Decrypt_File
                SharedMethods.SetValue(Executable, "SourceFileIsVariable", DecryptionSourceFileIsVariable.Checked)
                SharedMethods.SetValue(Executable, "SourceFile", DecryptionSourceFileCombobox.SelectedItem)
                SharedMethods.SetValue(Executable, "DestinationFile", DecryptionDestinationFileCombobox.SelectedItem)
                SharedMethods.SetValue(Executable, "DestinationFileIsVariable", DecryptionDestinationIsVariable.Checked)
                SharedMethods.SetValue(Executable, "PrivateKeyRing", DecryptionPrivateKeyFileCombobox.SelectedItem)
                SharedMethods.SetValue(Executable, "PrivateKeyRingIsVariable", DecryptionPrivateRingIsVariable.Checked)
                SharedMethods.SetValue(Executable, "Password", DecryptionPasswordTextbox.Text)
                ' The signature-verification key ring is saved under PublicKeyRing, the same name
                ' the encrypt case uses for the recipients' key ring.
                SharedMethods.SetValue(Executable, "PublicKeyRing", DecryptionVerifySignatureCombobox.SelectedItem)
                SharedMethods.SetValue(Executable, "PublicKeyRingIsVariable", DecryptionVerifySignatureIsVariable.Checked)
                SharedMethods.SetValue(Executable, "VerifySignature", DecryptionVerifySignatureCheckbox.Checked)
                SharedMethods.SetValue(Executable, "OverwriteExistingFile", DecryptionOverwriteDestinationFile.Checked)
            Case PGPTaskActionEnum.Create_Signature_File
                SharedMethods.SetValue(Executable, "SourceFileIsVariable", SignatureSourceFileIsVariable.Checked)
                SharedMethods.SetValue(Executable, "SourceFile", SignatureSourceFileCombobox.SelectedItem)
                SharedMethods.SetValue(Executable, "DestinationFile", SignatureDestinationFileCombobox.SelectedItem)
                SharedMethods.SetValue(Executable, "DestinationFileIsVariable", SignatureDestinationFileIsVariable.Checked)
                SharedMethods.SetValue(Executable, "PrivateKeyRing", SignaturePrivateKeyFileCombobox.SelectedItem)
                SharedMethods.SetValue(Executable, "PrivateKeyRingIsVariable", SignaturePrivateKeyRingIsVariable.Checked)
                SharedMethods.SetValue(Executable, "Password", SignaturePrivateKeyPassword.Text)
                ' EditValue may be Nothing here, in which case an empty string is stored. It is filled by
                ' LoadPrivateKey when a private key ring is chosen.
                SharedMethods.SetValue(Executable, "SelectedKeys", Convert.ToString(SignaturePrivateKeyLookupEdit.EditValue))
                SharedMethods.SetValue(Executable, "OverwriteExistingFile", SignatureDestinationOverwriteFile.Checked)
                SharedMethods.SetValue(Executable, "OutputAsAscii", SignatureDestinationOutputAsAscii.Checked)
                SharedMethods.SetValue(Executable, "IncludeFileData", SignatureDestinationIncludeFileData.Checked)
            Case PGPTaskActionEnum.Verify_File_Signature
                SharedMethods.SetValue(Executable, "SourceFileIsVariable", VerifySourceFileIsVariable.Checked)
                SharedMethods.SetValue(Executable, "SourceFile", VerifySourceFileCombobox.SelectedItem)
                ' For verification, the signature file goes under DestinationFile and
                ' DestinationFileIsVariable, the names other actions use for their output file.
                SharedMethods.SetValue(Executable, "DestinationFile", VerifySignatureFileCombobox.SelectedItem)
                SharedMethods.SetValue(Executable, "DestinationFileIsVariable", VerifySignatureFileIsVariable.Checked)
                SharedMethods.SetValue(Executable, "PublicKeyRing", VerifyPublicKeyRingFileCombobox.SelectedItem)
                SharedMethods.SetValue(Executable, "PublicKeyRingIsVariable", VerifyPublicKeyRingIsVariable.Checked)
                ' Only the verify action stores ResultsVariable.
                SharedMethods.SetValue(Executable, "ResultsVariable", VerifyResultsVariableCombobox.SelectedItem)
            ' Any other action value stores nothing beyond TaskAction.
            Case Else

        End Select
    End Sub

    ''' <summary>
    ''' Joins the Value of every checked item in list order with ";". For example, A checked, B
    ''' unchecked and C checked gives "A;C", and no checked items gives an empty string;
    ''' indeterminate items are skipped because only CheckState.Checked counts.
    ''' </summary>
    Private Function GetSelectedKeys(listBox As DevExpress.XtraEditors.CheckedListBoxControl) As String
        Dim result As String = String.Empty

        For Each item As DevExpress.XtraEditors.Controls.CheckedListBoxItem In listBox.Items
            If item.CheckState = CheckState.Checked Then
                ' The separator is added only before the second and later entries, so the result
                ' never starts or ends with a semicolon.
                If result.Length > 0 Then
                    result += ";"
                End If
                ' A checked item must carry a non-Nothing Value, since ToString is called on it.
                result += item.Value.ToString
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' Defaults the expected variable type to String, the type used for file-path variables.
    ''' </summary>
    Private Function GetSelectedVariable(comboBox As DevExpress.XtraEditors.ComboBoxEdit) As String
        Return GetSelectedVariable(comboBox, TypeCode.String)
    End Function

    ''' <summary>
    ''' Maps a combobox selection to a variable name. No selection or the SelectNewVariable
    ''' placeholder gives an empty string, the CreateNewVariable entry prompts for a new variable of
    ''' the expected type, and any other item is returned as its text.
    ''' </summary>
    Private Function GetSelectedVariable(comboBox As DevExpress.XtraEditors.ComboBoxEdit, expectedTypeCode As TypeCode) As String
        Dim result As String
        If comboBox.SelectedItem Is Nothing Then
            result = String.Empty
        ElseIf comboBox.SelectedItem.ToString = CreateNewVariable Then
            ' The variable service is looked up from DesignEnvironment each time this branch runs,
            ' and the result is stored in the VariableService field.
            VariableService = TryCast(DesignEnvironment.GetService(GetType(Microsoft.SqlServer.Dts.Runtime.Design.IDtsVariableService)), Microsoft.SqlServer.Dts.Runtime.Design.IDtsVariableService)
            Dim dtsVar As Microsoft.SqlServer.Dts.Runtime.Variable
            ' The prompt suggests the name "NewVariable" in the "User" namespace, with the data
            ' type derived from expectedTypeCode through ConvertTypeCodeToType.
            dtsVar = VariableService.PromptAndCreateVariable(ParentWindow, ParentContainer, "NewVariable", "User", ConvertTypeCodeToType(expectedTypeCode))

            ' When no variable comes back from the prompt, nothing is added and the caller gets an
            ' empty name.
            If dtsVar IsNot Nothing Then
                ' Reloads the combobox from Executable.Variables with the new variable's name
                ' passed in, so the new entry appears in the list.
                LoadVariablesIntoComboBox(comboBox, dtsVar.Name, Executable.Variables, expectedTypeCode)
                result = dtsVar.Name
            Else
                ' Moves the selection back to the first item so the create-new entry does not stay
                ' selected.
                comboBox.SelectedIndex = 0
                result = String.Empty
            End If
        ElseIf comboBox.SelectedItem.ToString = SelectNewVariable Then
            result = String.Empty
        Else
            result = comboBox.SelectedItem.ToString
        End If

        Return result
    End Function

    ''' <summary>
    ''' Returns the chosen file connection manager name, or an empty string. The two create entries
    ''' open the new-connection dialog for a FILE or FLATFILE connection. Any chosen or newly
    ''' created connection must have usage type File Exists or Create File; otherwise the selection
    ''' is reset to index 0 and an Exception is thrown, which the calling handler's Catch shows to
    ''' the user.
    ''' </summary>
    Private Function GetSelectedFileConnection(comboBox As DevExpress.XtraEditors.ComboBoxEdit) As String
        Dim result As String = String.Empty
        Dim connectionManagerType As String = String.Empty

        If comboBox.SelectedItem Is Nothing Then
            result = String.Empty
        Else
            If comboBox.SelectedItem.ToString = CreateLocalFileConnectionManager Then
                ' The strings "FILE" and "FLATFILE" are the connection types passed to
                ' CreateConnection below.
                connectionManagerType = "FILE"
            ElseIf comboBox.SelectedItem.ToString = CreateLocalFlatfileConnectionManager Then
                connectionManagerType = "FLATFILE"
            End If

            ' A non-empty type means one of the create entries was picked; otherwise the selection
            ' is treated as a placeholder or an existing connection.
            If connectionManagerType.Length > 0 Then
                Dim connectionService As Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService
                connectionService = TryCast(DesignEnvironment.GetService(GetType(Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService)), Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService)
                ' When the connection service cannot be obtained, nothing is created, the result
                ' stays empty and the selection is left unchanged.
                If connectionService IsNot Nothing Then
                    Dim connectionList As ArrayList
                    connectionList = connectionService.CreateConnection(connectionManagerType)
                    ' An empty list means no connection was created, so the selection falls back
                    ' to index 0.
                    If connectionList.Count > 0 Then
                        Dim fileConnectionManager As Microsoft.SqlServer.Dts.Runtime.ConnectionManager
                        fileConnectionManager = TryCast(connectionList(0), Microsoft.SqlServer.Dts.Runtime.ConnectionManager)
                        If fileConnectionManager IsNot Nothing Then
                            ' The new connection's usage type is looked up by name in
                            ' TaskConnections and must be File Exists or Create File before it is
                            ' accepted.
                            If GetUsageType(fileConnectionManager.Name, TaskConnections) = Microsoft.SqlServer.Dts.Runtime.DTSFileConnectionUsageType.FileExists OrElse GetUsageType(fileConnectionManager.Name, TaskConnections) = Microsoft.SqlServer.Dts.Runtime.DTSFileConnectionUsageType.CreateFile Then
                                ' Reloads the connection list with the new manager's name passed
                                ' in, so it appears in the combobox.
                                LoadFileConnectionManagers(comboBox, TaskConnections, fileConnectionManager.Name, True)
                                result = fileConnectionManager.Name
                            Else
                                comboBox.SelectedIndex = 0
                                ' The selection is reset before throwing, so the combobox does not
                                ' keep pointing at the rejected entry.
                                Throw New Exception("Please select a file connection manager with a usage type of Create File or File Exists.")
                            End If
                        Else
                            comboBox.SelectedIndex = 0
                        End If
                    Else
                        comboBox.SelectedIndex = 0
                    End If
                End If
            ElseIf comboBox.SelectedItem.ToString <> SelectConnectionManager Then
                Dim usage As Microsoft.SqlServer.Dts.Runtime.DTSFileConnectionUsageType = GetUsageType(comboBox.SelectedItem.ToString, TaskConnections)
                ' For example, a connection whose usage type is Folder Exists or Create Folder
                ' fails this test, so the combobox resets to index 0 and the exception message is
                ' shown.
                If usage <> Microsoft.SqlServer.Dts.Runtime.DTSFileConnectionUsageType.FileExists AndAlso usage <> Microsoft.SqlServer.Dts.Runtime.DTSFileConnectionUsageType.CreateFile Then
                    comboBox.SelectedIndex = 0
                    Throw New Exception("Please select a file connection manager with a usage type of Create File or File Exists.")
                Else
                    result = comboBox.SelectedItem.ToString
                End If
            Else
                ' The placeholder entry means no connection is chosen.
                result = String.Empty
            End If
        End If

        Return result

    End Function

    ''' <summary>
    ''' Resolves the public key ring's path from either a variable value or a file connection, then
    ''' loads it with LoadKeyRingFile. A PgpException is taken to mean the file holds no public keys
    ''' and gets an informational message, while any other failure is shown as an error.
    ''' </summary>
    Private Sub EncryptionPublicKeyFileCombobox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EncryptionPublicKeyFileCombobox.SelectedIndexChanged
        Dim filespec As String = String.Empty

        Try
            If EncryptionPublicKeyStoredInVariable.Checked Then
                Dim variableName As String = GetSelectedVariable(EncryptionPublicKeyFileCombobox)
                If variableName.Length > 0 Then
                    ' The variable's value is read through the VariableDispenser, and its string
                    ' form is used as the key ring's path.
                    filespec = SharedMethods.GetVariable(Executable.VariableDispenser, variableName).ToString
                End If
            Else
                Dim fileConnectionManagerName As String = GetSelectedFileConnection(EncryptionPublicKeyFileCombobox)
                If fileConnectionManagerName.Length > 0 Then
                    ' SharedMethods.GetFileConnectionManager turns the named connection into the
                    ' file specification that is loaded.
                    filespec = SharedMethods.GetFileConnectionManager(TaskConnections, fileConnectionManagerName)
                End If
            End If

            ' An empty path, from a placeholder, a cancelled create or no selection, skips
            ' loading.
            If filespec.Length > 0 Then
                LoadKeyRingFile(filespec)
            End If
        Catch opgex As Org.BouncyCastle.Bcpg.OpenPgp.PgpException
            Dim result As DialogResult = MessageHandler.ShowMessage("Select a file that contains public keys. '" & filespec & "' does not contain public keys.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Switches the source combobox between listing variables and listing file connections; the
    ''' last argument is True for source and key-ring pickers and False for destination pickers.
    ''' </summary>
    Private Sub EncryptionSourceStoredInVariableCheckbox_CheckedChanged(sender As Object, e As EventArgs) Handles EncryptionSourceStoredInVariableCheckbox.CheckedChanged
        Try
            SetVariableOrFileConnection(EncryptionSourceStoredInVariableCheckbox.Checked, EncryptionSourceFileLabel, EncryptionSourceFileCombobox, True)
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Destination pickers pass False as the last argument to SetVariableOrFileConnection.
    ''' </summary>
    Private Sub EncryptionDestinationStoredInVariable_CheckedChanged(sender As Object, e As EventArgs) Handles EncryptionDestinationStoredInVariable.CheckedChanged
        Try
            SetVariableOrFileConnection(EncryptionDestinationStoredInVariable.Checked, EncryptionDestinationFileLabel, EncryptionDestinationFileCombobox, False)
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Switches the public key ring picker between variable mode and connection mode.
    ''' </summary>
    Private Sub EncryptionPublicKeyStoredInVariable_CheckedChanged(sender As Object, e As EventArgs) Handles EncryptionPublicKeyStoredInVariable.CheckedChanged
        Try
            SetVariableOrFileConnection(EncryptionPublicKeyStoredInVariable.Checked, EncryptionPublicKeyFileLabel, EncryptionPublicKeyFileCombobox, True)
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' The returned name is not kept here. The call runs for its effects: the create entries open
    ''' their dialogs, and connections with the wrong usage type are rejected when the selection
    ''' changes.
    ''' </summary>
    Private Sub EncryptionDestinationFileCombobox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EncryptionDestinationFileCombobox.SelectedIndexChanged
        Try
            If EncryptionDestinationStoredInVariable.Checked = False Then
                Dim fileConnectionManagerName As String = GetSelectedFileConnection(EncryptionDestinationFileCombobox)
            Else
                Dim variableName As String = GetSelectedVariable(EncryptionDestinationFileCombobox)
            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' As with the destination picker, this validates or creates the source variable or connection
    ''' as soon as the selection changes.
    ''' </summary>
    Private Sub EncryptionSourceFileCombobox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EncryptionSourceFileCombobox.SelectedIndexChanged
        Try

            If EncryptionSourceStoredInVariableCheckbox.Checked = False Then
                Dim fileConnectionManagerName As String = GetSelectedFileConnection(EncryptionSourceFileCombobox)
            Else
                Dim variableName As String = GetSelectedVariable(EncryptionSourceFileCombobox)
            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Switches the decryption source picker between variables and file connections.
    ''' </summary>
    Private Sub DecryptionSourceFileIsVariable_CheckedChanged(sender As Object, e As EventArgs) Handles DecryptionSourceFileIsVariable.CheckedChanged
        Try
            SetVariableOrFileConnection(DecryptionSourceFileIsVariable.Checked, DecryptionSourceFileLabel, DecryptionSourceFileCombobox, True)
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Switches the decryption destination picker, passing False as the other destination pickers
    ''' do.
    ''' </summary>
    Private Sub DecryptionDestinationIsVariable_CheckedChanged(sender As Object, e As EventArgs) Handles DecryptionDestinationIsVariable.CheckedChanged
        Try
            SetVariableOrFileConnection(DecryptionDestinationIsVariable.Checked, DecryptionDestinationFileLabel, DecryptionDestinationFileCombobox, False)
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Switches the decryption private key ring picker between variables and file connections.
    ''' </summary>
    Private Sub DecryptionPrivateRingIsVariable_CheckedChanged(sender As Object, e As EventArgs) Handles DecryptionPrivateRingIsVariable.CheckedChanged
        Try
            SetVariableOrFileConnection(DecryptionPrivateRingIsVariable.Checked, DecryptionPrivateRingFileLabel, DecryptionPrivateKeyFileCombobox, True)
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Routes the decryption source selection through the variable or connection helper, which
    ''' creates new entries or rejects wrong usage types.
    ''' </summary>
    Private Sub DecryptionSourceFileCombobox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DecryptionSourceFileCombobox.SelectedIndexChanged
        Try
            If DecryptionSourceFileIsVariable.Checked = False Then
                Dim fileConnectionManagerName As String = GetSelectedFileConnection(DecryptionSourceFileCombobox)
            Else
                Dim variableName As String = GetSelectedVariable(DecryptionSourceFileCombobox)
            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Same validation as for the decryption source, applied to the decryption destination picker.
    ''' </summary>
    Private Sub DecryptionDestinationFileCombobox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DecryptionDestinationFileCombobox.SelectedIndexChanged
        Try
            If DecryptionDestinationIsVariable.Checked = False Then
                Dim fileConnectionManagerName As String = GetSelectedFileConnection(DecryptionDestinationFileCombobox)
            Else
                Dim variableName As String = GetSelectedVariable(DecryptionDestinationFileCombobox)
            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' The private key ring for decryption is only validated here; unlike the signature key ring,
    ''' no keys are loaded from it.
    ''' </summary>
    Private Sub DecryptionPrivateKeyFileCombobox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DecryptionPrivateKeyFileCombobox.SelectedIndexChanged
        Try
            If DecryptionPrivateRingIsVariable.Checked = False Then
                Dim fileConnectionManagerName As String = GetSelectedFileConnection(DecryptionPrivateKeyFileCombobox)
            Else
                Dim variableName As String = GetSelectedVariable(DecryptionPrivateKeyFileCombobox)
            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Resolves the signing key ring's path in the same way as the public key handler, then fills
    ''' SignaturePrivateKeyLookupEdit through LoadPrivateKey. There is no separate PgpException
    ''' catch, so every failure is shown as a generic error.
    ''' </summary>
    Private Sub SignaturePrivateKeyFileCombobox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SignaturePrivateKeyFileCombobox.SelectedIndexChanged
        Dim filespec As String = String.Empty

        Try
            If SignaturePrivateKeyRingIsVariable.Checked Then
                Dim variableName As String = GetSelectedVariable(SignaturePrivateKeyFileCombobox)
                If variableName.Length > 0 Then
                    filespec = SharedMethods.GetVariable(Executable.VariableDispenser, variableName).ToString
                End If
            Else
                Dim fileConnectionManagerName As String = GetSelectedFileConnection(SignaturePrivateKeyFileCombobox)
                If fileConnectionManagerName.Length > 0 Then
                    filespec = SharedMethods.GetFileConnectionManager(TaskConnections, fileConnectionManagerName)
                End If
            End If

            If filespec.Length > 0 Then
                ' The lookup filled here supplies the EditValue that SaveTaskSettings stores as
                ' SelectedKeys for the signature action.
                LoadPrivateKey(filespec, SignaturePrivateKeyLookupEdit)
            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Switches the signature source picker between variables and file connections, as the other
    ''' source pickers do.
    ''' </summary>
    Private Sub SignatureSourceFileIsVariable_CheckedChanged(sender As Object, e As EventArgs) Handles SignatureSourceFileIsVariable.CheckedChanged
        Try
            SetVariableOrFileConnection(SignatureSourceFileIsVariable.Checked, SignatureSourceFileLabel, SignatureSourceFileCombobox, True)
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

#End Region

End Class
End Namespace
