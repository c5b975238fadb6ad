Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Runtime.Design
Imports Org.BouncyCastle.Bcpg.OpenPgp

Imports ZENMEFEN.TaskFactory.Enums

Namespace PGPTask.UI
Partial Public Class PGPTaskForm
    Inherits ZENMEFEN.TaskFactory.BaseForm


#Region " Events "

    ''' <summary>
    ''' Fires after keys have been generated.
    ''' </summary>
    ''' <param name="privateKeyLocation"></param>
    ''' <param name="publicKeyLocation"></param>
    ''' <remarks></remarks>
    Private Sub keyForm_KeysCreated(ByVal privateKeyLocation As String, ByVal publicKeyLocation As String) Handles keyForm.KeysCreated
        'Load the public key ring from the file location that was selected.
        Try
            'Load the keys from the generated key.
            LoadPublicKeysIntoChecklist(SharedMethods.GetFileConnectionManager(mConnections, publicKeyLocation))
            ' The combobox is refilled with the new ring's connection selected, after the keys
            ' from that file are loaded into the list.
            LoadFileConnectionManagers(EncryptionPublicKeyFileCombobox, mConnections, publicKeyLocation, True)

            'Check the first key.
            EncryptionKeyCheckedListbox.Items.Item(0).CheckState = CheckState.Checked
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex, "Error", Nothing, False)
        End Try

    End Sub


    ''' <summary>
    ''' Handles clicking save button.  Checks if task is ready for save and saves if that is the case.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub SaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveButton.Click
        Try
            ' ValidateForm retrieves a string containing the names of missing values.  If any are missing it informs the user.
            Dim missingValues As String = String.Empty
            missingValues = ValidateForm()
            ' Saving happens only when nothing is missing. Otherwise the form stays open and lists
            ' what to choose.
            If missingValues.Length > 0 Then
                MessageHandler.ShowMessage(missingValues, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            Else
                SaveTaskValues()
                ' This is reached only if SaveTaskValues did not throw. When the form is shown
                ' with ShowDialog, setting DialogResult closes it with OK. An exception instead
                ' leaves the form open and shows the error.
                DialogResult = DialogResult.OK
            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex, "Error", Nothing, False)
        End Try

    End Sub
#End Region

#Region " Validation Functions "

    ''' <summary>
    ''' Checks that all necessary selections have been made before allowing save.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ValidateForm() As String
        Dim missingItems As String = String.Empty

        'Different action has different requirements for the form.  
        Select Case CType(ActionLookupEdit.GetColumnValue(ActionLookupEdit.Properties.Columns(0)), PGPTaskActionEnum)
            Case PGPTaskActionEnum.Encrypt_File
                missingItems = ValidateEncryptionForm()
            Case PGPTaskActionEnum.Decrypt_File
                missingItems = ValidateDecryptionForm()
            Case PGPTaskActionEnum.Create_Signature_File
                missingItems = ValidateSignatureForm()
            Case PGPTaskActionEnum.Verify_File_Signature
                missingItems = ValidateVerifyForm()
        End Select

        ' An empty string means the form is complete. Each message ends with a new line so several
        ' can be listed in one box.
        Return missingItems
    End Function

    ''' <summary>
    ''' Check required parts of verify form have been selected.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ValidateVerifyForm() As String
        ' SelectNewVariable and SelectConnectionManager are the placeholder entries, so picking
        ' either counts as no choice. SelectedItem must not be Nothing in these checks, otherwise
        ' ToString throws and SaveButton_Click shows the exception. The same pattern repeats for
        ' every file in the Validate functions below.
        Dim missingItems As String = String.Empty

        'Check that the source file has been selected.
        If VerifySourceFileIsVariable.Checked Then
            'Check that the variable has been selected.
            If VerifySourceFileCombobox.SelectedItem.ToString = SelectNewVariable Then
                missingItems &= "Select a variable for the file to verify." & ControlChars.NewLine

            End If
        ElseIf VerifySourceFileCombobox.SelectedItem.ToString = SelectConnectionManager Then
            'Check if the connection manager has been selected.
            missingItems &= "Select a connection manager for the file to verify." & ControlChars.NewLine
        End If

        'Check that the signature file has been selected.
        If VerifySignatureFileIsVariable.Checked Then
            'Check that the variable has been selected.
            If VerifySignatureFileCombobox.SelectedItem.ToString = SelectNewVariable Then
                missingItems &= "Select a variable for the signature file." & ControlChars.NewLine

            End If
        ElseIf VerifySignatureFileCombobox.SelectedItem.ToString = SelectConnectionManager Then
            'Check if the connection manager has been selected.
            missingItems &= "Select a connection manager for the signature file." & ControlChars.NewLine

        End If

        'Check that the location of the public key ring has been selected.
        If VerifyPublicKeyRingIsVariable.Checked Then
            'Check that the variable has been selected.
            If VerifyPublicKeyRingFileCombobox.SelectedItem.ToString = SelectNewVariable Then
                missingItems &= "Select a variable for the public key ring file." & ControlChars.NewLine

            End If
        ElseIf VerifyPublicKeyRingFileCombobox.SelectedItem.ToString = SelectConnectionManager Then
            'Check if the connection manager has been selected.
            missingItems &= "Select a connection manager for the public key ring file." & ControlChars.NewLine

        End If

        'Check that the results variable is selected.
        If VerifyResultsVariableCombobox.SelectedItem.ToString = SelectNewVariable Then
            missingItems &= "Select a variable for the verification results." & ControlChars.NewLine
        End If

        Return missingItems
    End Function

    ''' <summary>
    ''' Check required parts of encrypt form have been selected.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ValidateEncryptionForm() As String
        Dim missingItems As String = String.Empty

        'Check that the source file has been selected.
        If EncryptionSourceStoredInVariableCheckbox.Checked Then
            'Check that the variable has been selected.
            If EncryptionSourceFileCombobox.SelectedItem.ToString = SelectNewVariable Then
                missingItems &= "Select a variable for the file to encrypt." & ControlChars.NewLine

            End If
        ElseIf EncryptionSourceFileCombobox.SelectedItem.ToString = SelectConnectionManager Then
            'Check if the connection manager has been selected.
            missingItems &= "Select a connection manager for the file to encrypt." & ControlChars.NewLine
        End If

        'Check that the destination file has been selected.
        If EncryptionDestinationStoredInVariable.Checked Then
            'Check that the variable has been selected.
            If EncryptionDestinationFileCombobox.SelectedItem.ToString = SelectNewVariable Then
                missingItems &= "Select a variable for the destination of the encrypted file." & ControlChars.NewLine

            End If
        ElseIf EncryptionDestinationFileCombobox.SelectedItem.ToString = SelectConnectionManager Then
            'Check if the connection manager has been selected.
            missingItems &= "Select a connection manager for the destination of the encrypted file." & ControlChars.NewLine

        End If

        'Check that the location of the public key ring has been selected.
        If EncryptionPublicKeyStoredInVariable.Checked Then
            'Check that the variable has been selected.
            If EncryptionPublicKeyFileCombobox.SelectedItem.ToString = SelectNewVariable Then
                missingItems &= "Select a variable for the public key ring file." & ControlChars.NewLine

            End If
        ElseIf EncryptionPublicKeyFileCombobox.SelectedItem.ToString = SelectConnectionManager Then
            'Check if the connection manager has been selected.
            missingItems &= "Select a connection manager for the public key ring file." & ControlChars.NewLine

        End If

        'Check that at least one key is checked.
        Dim keyCheckedFlag As Boolean = False
        ' One checked key is enough, so the loop stops at the first one. An empty list leaves the
        ' flag False and adds the message.
        For Each item As DevExpress.XtraEditors.Controls.CheckedListBoxItem In EncryptionKeyCheckedListbox.Items
            If item.CheckState = CheckState.Checked Then
                keyCheckedFlag = True
                Exit For
            End If
        Next
        If keyCheckedFlag = False Then
            missingItems &= "Select at least one key to encrypt the file with." & ControlChars.NewLine
        End If

        Return missingItems
    End Function

    ''' <summary>
    ''' Check required parts of signature form have been selected.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ValidateSignatureForm() As String
        Dim missingItems As String = String.Empty

        'Check that the source file has been selected.
        If SignatureSourceFileIsVariable.Checked Then
            'Check that the variable has been selected.
            If SignatureSourceFileCombobox.SelectedItem.ToString = SelectNewVariable Then
                missingItems &= "Select a variable for the file to sign." & ControlChars.NewLine

            End If
        ElseIf SignatureSourceFileCombobox.SelectedItem.ToString = SelectConnectionManager Then
            'Check if the connection manager has been selected.
            missingItems &= "Select a connection manager for the file to sign." & ControlChars.NewLine

        End If

        'Check that the destination file has been selected.
        If SignatureDestinationFileIsVariable.Checked Then
            'Check that the variable has been selected.
            If SignatureDestinationFileCombobox.SelectedItem.ToString = SelectNewVariable Then
                missingItems &= "Select a variable for the destination of the signed file." & ControlChars.NewLine

            End If
        ElseIf SignatureDestinationFileCombobox.SelectedItem.ToString = SelectConnectionManager Then
            'Check if the connection manager has been selected.
            missingItems &= "Select a connection manager for the destination of the signed file." & ControlChars.NewLine

        End If

        'Check that the location of the private key ring has been selected.
        If SignaturePrivateKeyRingIsVariable.Checked Then
            'Check that the variable has been selected.
            If SignaturePrivateKeyFileCombobox.SelectedItem.ToString = SelectNewVariable Then
                missingItems &= "Select a variable for the private key ring file." & ControlChars.NewLine

            End If
        ElseIf SignaturePrivateKeyFileCombobox.SelectedItem.ToString = SelectConnectionManager Then
            'Check if the connection manager has been selected.
            missingItems &= "Select a connection manager for the private key ring file." & ControlChars.NewLine

        End If

        'Check that a private key is selected.
        If SignaturePrivateKeyLookupEdit.EditValue Is Nothing Then
            ' Nothing here is the only test, and SaveTaskValues depends on it before reading the
            ' value.
            missingItems &= "Select a private key" & ControlChars.NewLine
        End If

        Return missingItems
    End Function

    ''' <summary>
    ''' Check required parts of decrypt form have been selected.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ValidateDecryptionForm() As String
        ' The signature-checking key ring is only required when DecryptionVerifySignatureCheckbox
        ' is checked. The source, destination and private ring are always required.
        Dim missingItems As String = String.Empty

        'Check that the source file has been selected.
        If DecryptionSourceFileIsVariable.Checked Then
            'Check that the variable has been selected.
            If DecryptionSourceFileCombobox.SelectedItem.ToString = SelectNewVariable Then
                missingItems &= "Select a variable for the file to decrypt." & ControlChars.NewLine

            End If
        ElseIf DecryptionSourceFileCombobox.SelectedItem.ToString = SelectConnectionManager Then
            'Check if the connection manager has been selected.
            missingItems &= "Select a connection manager for the file to decrypt." & ControlChars.NewLine

        End If

        'Check that the destination file has been selected.
        If DecryptionDestinationIsVariable.Checked Then
            'Check that the variable has been selected.
            If DecryptionDestinationFileCombobox.SelectedItem.ToString = SelectNewVariable Then
                missingItems &= "Select a variable for the destination of the decrypted file." & ControlChars.NewLine

            End If
        ElseIf DecryptionDestinationFileCombobox.SelectedItem.ToString = SelectConnectionManager Then
            'Check if the connection manager has been selected.
            missingItems &= "Select a connection manager for the destination of the decrypted file." & ControlChars.NewLine

        End If

        'Check that the location of the private key ring has been selected.
        If DecryptionPrivateRingIsVariable.Checked Then
            'Check that the variable has been selected.
            If DecryptionPrivateKeyFileCombobox.SelectedItem.ToString = SelectNewVariable Then
                missingItems &= "Select a variable for the private key ring file." & ControlChars.NewLine

            End If
        ElseIf DecryptionPrivateKeyFileCombobox.SelectedItem.ToString = SelectConnectionManager Then
            'Check if the connection manager has been selected.
            missingItems &= "Select a connection manager for the private key ring file." & ControlChars.NewLine

        End If

        'Check the verify signature ring location has been selected.
        If DecryptionVerifySignatureCheckbox.Checked Then

            'Check that the location of the public key ring has been selected.
            If DecryptionVerifySignatureIsVariable.Checked Then
                'Check that the variable has been selected.
                If DecryptionVerifySignatureCombobox.SelectedItem.ToString = SelectNewVariable Then
                    missingItems &= "Select a variable for the verify signature public key ring file." & ControlChars.NewLine

                End If
            ElseIf DecryptionVerifySignatureCombobox.SelectedItem.ToString = SelectConnectionManager Then
                'Check if the connection manager has been selected.
                missingItems &= "Select a connection manager for the verify signature public key ring file." & ControlChars.NewLine

            End If
        End If

        Return missingItems
    End Function
#End Region

#Region "Loading Task Values into Form"
    ''' <summary>
    ''' Save form values to task values
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SaveTaskValues()
        'Save values to the task based on the selected action.
        Dim selection As PGPTaskActionEnum = CType(ActionLookupEdit.GetColumnValue(ActionLookupEdit.Properties.Columns(0)), PGPTaskActionEnum)

        ' The action is written first, then only the properties the chosen action uses. Properties
        ' that only other actions use keep the value they held before. Names such as SourceFile
        ' and PublicKeyRing are shared, so their meaning depends on TaskAction.
        SharedMethods.SetValue(mTaskHost, "TaskAction", selection) 'Saves the action

        Select Case selection
            Case PGPTaskActionEnum.Encrypt_File
                'Set values necessary for encryption.
                SharedMethods.SetValue(mTaskHost, "SourceFileIsVariable", Me.EncryptionSourceStoredInVariableCheckbox.Checked)
                SharedMethods.SetValue(mTaskHost, "SourceFile", Me.EncryptionSourceFileCombobox.SelectedItem)
                SharedMethods.SetValue(mTaskHost, "SourceFileIsSigned", Me.EncryptionSourceFileSignedCheckbox.Checked)

                SharedMethods.SetValue(mTaskHost, "DestinationFile", Me.EncryptionDestinationFileCombobox.SelectedItem)
                SharedMethods.SetValue(mTaskHost, "DestinationFileIsVariable", Me.EncryptionDestinationStoredInVariable.Checked)

                SharedMethods.SetValue(mTaskHost, "PublicKeyRing", Me.EncryptionPublicKeyFileCombobox.SelectedItem)
                SharedMethods.SetValue(mTaskHost, "PublicKeyRingIsVariable", Me.EncryptionPublicKeyStoredInVariable.Checked)

                ' Encrypt stores every checked key as one ';'-joined string, while Sign stores the
                ' single lookup value under the same SelectedKeys property.
                SharedMethods.SetValue(mTaskHost, "SelectedKeys", Me.GetSelectedKeys(EncryptionKeyCheckedListbox))

                SharedMethods.SetValue(mTaskHost, "OverwriteExistingFile", Me.EncryptionOverwriteDestination.Checked)
                SharedMethods.SetValue(mTaskHost, "OutputAsAscii", Me.EncryptionOutputAsAsciiCheckbox.Checked)
                SharedMethods.SetValue(mTaskHost, "UseOldFormat", EncryptionUseOldFormatCheckbox.Checked)
                SharedMethods.SetValue(mTaskHost, "RemoveSource", EncryptionRemoveSourceFileCheckbox.Checked)


            Case PGPTaskActionEnum.Decrypt_File
                'Set values necessary for decryption.
                SharedMethods.SetValue(mTaskHost, "SourceFileIsVariable", Me.DecryptionSourceFileIsVariable.Checked)
                SharedMethods.SetValue(mTaskHost, "SourceFile", Me.DecryptionSourceFileCombobox.SelectedItem)

                SharedMethods.SetValue(mTaskHost, "DestinationFile", Me.DecryptionDestinationFileCombobox.SelectedItem)
                SharedMethods.SetValue(mTaskHost, "DestinationFileIsVariable", Me.DecryptionDestinationIsVariable.Checked)

                SharedMethods.SetValue(mTaskHost, "PrivateKeyRing", Me.DecryptionPrivateKeyFileCombobox.SelectedItem)
                SharedMethods.SetValue(mTaskHost, "PrivateKeyRingIsVariable", Me.DecryptionPrivateRingIsVariable.Checked)

                SharedMethods.SetValue(mTaskHost, "Password", Me.DecryptionPasswordTextbox.Text)

                ' The verify-signature key ring is written whatever the state of VerifySignature,
                ' while ValidateDecryptionForm only requires it when that box is checked.
                SharedMethods.SetValue(mTaskHost, "PublicKeyRing", Me.DecryptionVerifySignatureCombobox.SelectedItem)
                SharedMethods.SetValue(mTaskHost, "PublicKeyRingIsVariable", Me.DecryptionVerifySignatureIsVariable.Checked)
                SharedMethods.SetValue(mTaskHost, "VerifySignature", Me.DecryptionVerifySignatureCheckbox.Checked)
                SharedMethods.SetValue(mTaskHost, "OverwriteExistingFile", Me.DecryptionOverwriteDestinationFile.Checked)

            Case PGPTaskActionEnum.Create_Signature_File
                SharedMethods.SetValue(mTaskHost, "SourceFileIsVariable", Me.SignatureSourceFileIsVariable.Checked)
                SharedMethods.SetValue(mTaskHost, "SourceFile", Me.SignatureSourceFileCombobox.SelectedItem)

                SharedMethods.SetValue(mTaskHost, "DestinationFile", Me.SignatureDestinationFileCombobox.SelectedItem)
                SharedMethods.SetValue(mTaskHost, "DestinationFileIsVariable", Me.SignatureDestinationFileIsVariable.Checked)

                SharedMethods.SetValue(mTaskHost, "PrivateKeyRing", Me.SignaturePrivateKeyFileCombobox.SelectedItem)
                SharedMethods.SetValue(mTaskHost, "PrivateKeyRingIsVariable", Me.SignaturePrivateKeyRingIsVariable.Checked)

                SharedMethods.SetValue(mTaskHost, "Password", Me.SignaturePrivateKeyPassword.Text)
                ' This calls ToString on EditValue with no check of its own. It relies on
                ' SaveButton_Click running ValidateSignatureForm first, which rejects a Nothing
                ' EditValue. Called without that check, an unselected key would throw here.
                SharedMethods.SetValue(mTaskHost, "SelectedKeys", Me.SignaturePrivateKeyLookupEdit.EditValue.ToString)

                SharedMethods.SetValue(mTaskHost, "OverwriteExistingFile", Me.SignatureDestinationOverwriteFile.Checked)
                SharedMethods.SetValue(mTaskHost, "OutputAsAscii", Me.SignatureDestinationOutputAsAscii.Checked)
                SharedMethods.SetValue(mTaskHost, "IncludeFileData", Me.SignatureDestinationIncludeFileData.Checked)

            Case PGPTaskActionEnum.Verify_File_Signature
                SharedMethods.SetValue(mTaskHost, "SourceFileIsVariable", VerifySourceFileIsVariable.Checked)
                SharedMethods.SetValue(mTaskHost, "SourceFile", VerifySourceFileCombobox.SelectedItem)

                ' The verify form has no destination, so the signature file is stored under
                ' DestinationFile and its flag under DestinationFileIsVariable. Whatever reads the
                ' task for Verify must take the signature file from there.
                SharedMethods.SetValue(mTaskHost, "DestinationFile", VerifySignatureFileCombobox.SelectedItem)
                SharedMethods.SetValue(mTaskHost, "DestinationFileIsVariable", VerifySignatureFileIsVariable.Checked)

                SharedMethods.SetValue(mTaskHost, "PublicKeyRing", VerifyPublicKeyRingFileCombobox.SelectedItem)
                SharedMethods.SetValue(mTaskHost, "PublicKeyRingIsVariable", VerifyPublicKeyRingIsVariable.Checked)

                SharedMethods.SetValue(mTaskHost, "ResultsVariable", VerifyResultsVariableCombobox.SelectedItem)

        End Select

    End Sub

    ''' <summary>
    ''' Retrieves the selected keys from the passed in listbox and returns them as a string separated by semicolons.
    ''' </summary>
    ''' <param name="listBox"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetSelectedKeys(ByVal listBox As DevExpress.XtraEditors.CheckedListBoxControl) As String
        Dim selectedKeys As String = String.Empty

        ' Checked values are joined in list order with ';', and a value that itself contains ';'
        ' is not escaped. For example, "A1" and "C3" checked give "A1;C3", and nothing checked
        ' gives an empty string.
        For Each item As DevExpress.XtraEditors.Controls.CheckedListBoxItem In listBox.Items
            If item.CheckState = CheckState.Checked Then
                If selectedKeys.Length > 0 Then
                    selectedKeys &= ";" 'value separator
                End If
                selectedKeys &= item.Value.ToString
            End If
        Next

        Return selectedKeys
    End Function

    ''' <summary>
    ''' Helper function to retrieve the data from the combobox.  Filters the variables by type as a string.
    ''' </summary>
    ''' <param name="comboBox"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetVariableSelection(ByVal comboBox As DevExpress.XtraEditors.ComboBoxEdit) As String
        ' File path variables default to the String type.
        Return GetVariableSelection(comboBox, TypeCode.String)
    End Function

    ''' <summary>
    ''' Helper function to retrieves the data from the combobox.
    ''' </summary>
    ''' <param name="comboBox"> Combobox to retrieve value from</param>
    ''' <param name="type">Type of variable to be loaded</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetVariableSelection(ByVal comboBox As DevExpress.XtraEditors.ComboBoxEdit, ByVal type As TypeCode) As String
        If comboBox.SelectedItem Is Nothing Then
            'Nothing is selected.
            Return String.Empty
        ElseIf comboBox.SelectedItem.ToString = CreateNewVariable Then
            'User selected to create a variable.  
            'Show the dialog using variable dispenser.
            mDtsVariableService = TryCast(mServiceProvider.GetService(GetType(IDtsVariableService)), IDtsVariableService)

            ' A Nothing result is treated as a cancelled dialog. The prompt proposes the name
            ' NewVariable in the User namespace, with the type converted from the TypeCode.
            Dim dtsVariable As Variable = mDtsVariableService.PromptAndCreateVariable _
                                           (parentWindow, dtsContainer, "NewVariable", "User", _
                                            ConvertTypeCodeToType(type))

            'Load variables.
            If Not dtsVariable Is Nothing Then
                ' The combobox is refilled so the new variable is listed and selected, then its
                ' name is returned.
                LoadVariablesIntoComboBox(comboBox, dtsVariable.Name, mTaskHost.Variables, _
                                          type)
                Return dtsVariable.Name

            Else
                ' No variable was created, so the selection goes back to index 0 and an empty
                ' string is returned.
                comboBox.SelectedIndex = 0
            End If

        ElseIf comboBox.SelectedItem.ToString <> SelectNewVariable Then
            Return comboBox.SelectedItem.ToString
        End If

        ' Placeholders and cancelled creates end here with an empty string, which callers read as
        ' no selection.
        Return String.Empty
    End Function

    ''' <summary>
    ''' Get connection manager information or creates one depending on the selection made.
    ''' </summary>
    ''' <param name="comboBox">Combobox to retrieve value from</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetFileConnectionSelection(ByVal comboBox As DevExpress.XtraEditors.ComboBoxEdit) As String
        Dim connectionType As String = String.Empty

        'Selection was made to create a new connection manager.
        If comboBox.SelectedItem Is Nothing Then
            Return String.Empty
        ElseIf comboBox.SelectedItem.ToString = CreateLocalFileConnectionManager Then
            ' FILE and FLATFILE are the SSIS connection type names passed to CreateConnection. Any
            ' other entry leaves connectionType empty and is handled as an existing connection
            ' below.
            connectionType = "FILE"
        ElseIf comboBox.SelectedItem.ToString = CreateLocalFlatfileConnectionManager Then
            connectionType = "FLATFILE"
        End If

        If connectionType.Length > 0 Then
            Dim dtsConnectionService As IDtsConnectionService = _
                TryCast(mServiceProvider.GetService(GetType(IDtsConnectionService)), IDtsConnectionService)

            ' If the connection service is not available, the selection is left unchanged and an
            ' empty string is returned.
            If Not dtsConnectionService Is Nothing Then
                Dim connectionList As ArrayList = dtsConnectionService.CreateConnection(connectionType)

                ' An empty list means no connection manager was created.
                If connectionList.Count > 0 Then
                    Dim filConnection As ConnectionManager = TryCast(connectionList(0), ConnectionManager)
                    If Not filConnection Is Nothing Then
                        ' Only a usage type of File Exists or Create File is accepted. The
                        ' combobox is refilled with the new connection selected before its name is
                        ' returned.
                        If GetUsageType(filConnection.Name, mConnections) = DTSFileConnectionUsageType.FileExists OrElse _
                           GetUsageType(filConnection.Name, mConnections) = DTSFileConnectionUsageType.CreateFile Then
                            LoadFileConnectionManagers(comboBox, mConnections, filConnection.Name, True)
                            Return filConnection.Name
                        End If
                        ' Any other usage type puts the selection back to index 0 before throwing,
                        ' so the rejected connection does not stay selected. Callers show
                        ' ex.Message.
                        comboBox.SelectedIndex = 0
                        Throw New Exception("Please select a file connection manager with a usage type of Create File or File Exists.")
                    End If
                End If
                ' This is reached when no connection manager came back. The selection returns to
                ' index 0 and an empty string is returned.
                comboBox.SelectedIndex = 0
            End If
        ElseIf comboBox.SelectedItem.ToString <> SelectConnectionManager Then
            ' An existing connection picked from the list must meet the same usage type rule as a
            ' newly created one.
            Select Case GetUsageType((comboBox.SelectedItem.ToString), mConnections)
                Case DTSFileConnectionUsageType.FileExists, DTSFileConnectionUsageType.CreateFile
                    Return comboBox.SelectedItem.ToString
                Case Else
                    comboBox.SelectedIndex = 0
                    Throw New Exception("Please select a file connection manager with a usage type of Create File or File Exists.")
            End Select
        End If

        Return String.Empty
    End Function
#End Region

#Region "Actions to take on selection change"
    ''' <summary>
    ''' Fires to load the keys into the key listbox if the selected key file changes.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub EncryptionPublicKeyFileCombobox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EncryptionPublicKeyFileCombobox.SelectedIndexChanged
        ' This is declared outside the Try so that the PgpException handler can name the file in
        ' its message.
        Dim fileLocation As String = String.Empty
        Try

            'Find out if the key has been saved as a variable or to a connection manager.
            If EncryptionPublicKeyStoredInVariable.Checked Then
                'Stored as a variable.  Get the variable name.
                Dim variableName As String = GetVariableSelection(EncryptionPublicKeyFileCombobox)

                If variableName.Length > 0 Then
                    'Get the value of the variable.
                    fileLocation = SharedMethods.GetVariable(mTaskHost.VariableDispenser, variableName).ToString
                End If
            Else
                Dim connectionName As String = GetFileConnectionSelection(EncryptionPublicKeyFileCombobox)

                'Stored as a connection manager.  Get the value stored in the connection string.
                If connectionName.Length > 0 Then
                    fileLocation = SharedMethods.GetFileConnectionManager(mConnections, connectionName)
                End If
            End If

            'Load the checklistbox with keys by reading the file.
            If fileLocation.Length > 0 Then
                ' An empty location, from a placeholder, a cancelled create or an empty variable
                ' value, leaves the key list as it is.
                LoadPublicKeysIntoChecklist(fileLocation)
            End If
        Catch ex As PgpException
            ' PgpException has to be caught before Exception, or the general handler would take
            ' it. Here it is taken to mean the file holds no public keys, so the user gets an
            ' information message rather than an error.
            MessageHandler.  _
                ShowMessage("Select a file that contains public keys. '" + fileLocation + "' does not contain public keys.", "Information", _
                            MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try

    End Sub



    ''' <summary>
    ''' Show source connection Manager or variable choice depending on checkbox.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub SourceStoredInVariableCheckbox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EncryptionSourceStoredInVariableCheckbox.CheckedChanged
        Try
            ' This runs on every change of the checkbox, so the combobox contents match the
            ' storage kind that ValidateEncryptionForm and SaveTaskValues read from the same
            ' checkbox.
            LoadConnectionManagersOrVariables(EncryptionSourceStoredInVariableCheckbox.Checked, _
                                              EncryptionSourceFileLabel, EncryptionSourceFileCombobox, True)
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Show destination connection manager or variable choice depending on checkbox.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub EncryptionDestinationStoredInVariable_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EncryptionDestinationStoredInVariable.CheckedChanged
        Try
            LoadConnectionManagersOrVariables(EncryptionDestinationStoredInVariable.Checked, _
                                              EncryptionDestinationFileLabel, EncryptionDestinationFileCombobox, False)
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Show public key connection manager or variable choice depending on checkbox.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub EncryptionPublicKeyStoredInVariable_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EncryptionPublicKeyStoredInVariable.CheckedChanged
        Try

            ' After this switch the public key list is only reloaded when the combobox selection
            ' changes and resolves to a file.
            LoadConnectionManagersOrVariables(EncryptionPublicKeyStoredInVariable.Checked, EncryptionPublicKeyFileLabel, _
                                              EncryptionPublicKeyFileCombobox, True)
        Catch ex As Exception

            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try

    End Sub

    ''' <summary>
    ''' Handles the selection of a connection manager or variable for the destination file.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub EncryptionDestinationFileCombobox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EncryptionDestinationFileCombobox.SelectedIndexChanged
        Try
            If Not EncryptionDestinationStoredInVariable.Checked Then
                ' The returned name is not needed here. The call is made for its effects: it
                ' creates a connection manager or variable when a create entry is picked, and it
                ' rejects a connection whose usage type is neither File Exists nor Create File.
                Dim connectionName As String = GetFileConnectionSelection(EncryptionDestinationFileCombobox)

            Else
                Dim variableName As String = GetVariableSelection(EncryptionDestinationFileCombobox)

            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Handles the selection of a connection manager or variable for the source file.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub EncryptionSourceFileCombobox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EncryptionSourceFileCombobox.SelectedIndexChanged
        Try
            If Not EncryptionSourceStoredInVariableCheckbox.Checked Then
                ' The name is discarded here too. The call only creates new entries and applies
                ' the usage type rule.
                Dim connectionName As String = GetFileConnectionSelection(EncryptionSourceFileCombobox)
            Else
                Dim variableName As String = GetVariableSelection(EncryptionSourceFileCombobox)
            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Show source connection Manager or variable choice depending on checkbox.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub DecryptionSourceFileIsVariable_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DecryptionSourceFileIsVariable.CheckedChanged
        Try
            LoadConnectionManagersOrVariables(DecryptionSourceFileIsVariable.Checked, DecryptionSourceFileLabel, _
                                              DecryptionSourceFileCombobox, True)

        Catch ex As Exception

            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub
#End Region

End Class
End Namespace
