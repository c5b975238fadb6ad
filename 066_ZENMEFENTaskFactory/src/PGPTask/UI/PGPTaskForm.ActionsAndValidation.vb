Imports Microsoft.SqlServer.Dts.Runtime
Imports ZENMEFEN.TaskFactory.Enums
Imports ZENMEFEN.TaskFactory.SharedMethods
Imports ZENMEFEN.TaskFactory.MessageHandler

Namespace PGPTask.UI
Partial Public Class PGPTaskForm
	Inherits ZENMEFEN.TaskFactory.BaseForm

	''' <summary>
	''' The handlers read variables and connections through these two fields, so both must be set
	''' before an action is selected or saved settings are loaded.
	''' </summary>
	Private _taskHost As TaskHost
	Private _connections As Connections

	''' <summary>
	''' Restores saved settings into the verify panel. A property that is Nothing or empty leaves
	''' its control at its current state. Each flag is restored before its value, so the variable or
	''' connection choice is set before the selection.
	''' </summary>
	Private Sub LoadVerifySignaturePanel()
		'Populate verification source combobox
		If GetProperty(_taskHost, "SourceFileIsVariable") IsNot Nothing Then
			If GetProperty(_taskHost, "SourceFileIsVariable").ToString.Length > 0 Then
				VerifySourceFileIsVariable.Checked = Convert.ToBoolean(GetProperty(_taskHost, "SourceFileIsVariable"))
			End If
		End If
		If GetProperty(_taskHost, "SourceFile") IsNot Nothing Then
			If GetProperty(_taskHost, "SourceFile").ToString.Length > 0 Then
				VerifySourceFileCombobox.SelectedItem = (GetProperty(_taskHost, "SourceFile")).ToString
			End If
		End If

		'Populate signature file combobox
		If GetProperty(_taskHost, "DestinationFileIsVariable") IsNot Nothing Then
			If GetProperty(_taskHost, "DestinationFileIsVariable").ToString.Length > 0 Then
				' The verify action keeps its signature file under the DestinationFile property,
				' the same name the other actions use for their output file, so this flag belongs
				' to the signature file.
				VerifySignatureFileIsVariable.Checked = Convert.ToBoolean(GetProperty(_taskHost, "DestinationFileIsVariable"))
			End If
		End If

		If GetProperty(_taskHost, "DestinationFile") IsNot Nothing Then
			If GetProperty(_taskHost, "DestinationFile").ToString.Length > 0 Then
				' The signature file path is read back from DestinationFile, not from a
				' signature-specific property; saving must write it under that same name or it
				' will not reload here.
				VerifySignatureFileCombobox.SelectedItem = (GetProperty(_taskHost, "DestinationFile")).ToString
			End If
		End If

		'Populate public key ring file combobox
		If GetProperty(_taskHost, "PublicKeyRingIsVariable") IsNot Nothing Then
			If GetProperty(_taskHost, "PublicKeyRingIsVariable").ToString.Length > 0 Then
				VerifyPublicKeyRingIsVariable.Checked = Convert.ToBoolean(GetProperty(_taskHost, "PublicKeyRingIsVariable"))
			End If
		End If
		If GetProperty(_taskHost, "PublicKeyRing") IsNot Nothing Then
			If GetProperty(_taskHost, "PublicKeyRing").ToString.Length > 0 Then
				' The public key ring is read from the shared PublicKeyRing property, so switching
				' actions and saving can replace a key ring stored by another action.
				VerifyPublicKeyRingFileCombobox.SelectedItem = (GetProperty(_taskHost, "PublicKeyRing")).ToString
			End If
		End If

		If GetProperty(_taskHost, "ResultsVariable") IsNot Nothing Then
			If GetProperty(_taskHost, "ResultsVariable").ToString.Length > 0 Then
				VerifyResultsVariableCombobox.SelectedItem = (GetProperty(_taskHost, "ResultsVariable")).ToString
			End If
		End If
	End Sub

	''' <summary>
	''' Every action change refills that action's comboboxes from the current state of its
	''' IsVariable checkboxes. A selection made before the switch is not carried over, because
	''' String.Empty is passed as the value to select.
	''' </summary>
	Private Sub ActionLookupEdit_EditValueChanged(sender As Object, e As EventArgs) Handles ActionLookupEdit.EditValueChanged

		' Column 0 of the action lookup holds the PGPTaskActionEnum value, so this reads the
		' action from the selected row rather than from the display text.
		Select Case CType(ActionLookupEdit.GetColumnValue(ActionLookupEdit.Properties.Columns(0)), PGPTaskActionEnum)
			Case PGPTaskActionEnum.Encrypt_File
				'Populate the encryption source file combobox, based on whether it should be populated with variables or file connection managers
				If EncryptionSourceStoredInVariableCheckbox.Checked Then
					LoadStringVariablesIntoComboBox(EncryptionSourceFileCombobox, String.Empty, _taskHost.Variables)
				Else
					' Sources and key rings pass True as the last argument, and destinations pass
					' False. Keep this pattern when adding another file combobox.
					LoadFileConnectionManagers(EncryptionSourceFileCombobox, _connections, String.Empty, True)
				End If
				'Populate the encryption destination file combobox, based on whether it should be populated with variables or file connection managers
				If EncryptionDestinationStoredInVariable.Checked Then
					LoadStringVariablesIntoComboBox(EncryptionDestinationFileCombobox, String.Empty, _taskHost.Variables)
				Else
					LoadFileConnectionManagers(EncryptionDestinationFileCombobox, _connections, String.Empty, False)
				End If
				'Populate public key combobox
				If EncryptionPublicKeyStoredInVariable.Checked Then
					LoadStringVariablesIntoComboBox(EncryptionPublicKeyFileCombobox, String.Empty, _taskHost.Variables)
				Else
					LoadFileConnectionManagers(EncryptionPublicKeyFileCombobox, _connections, String.Empty, True)
				End If

				' Each case sets all four panels, so exactly one panel is visible after a known
				' action is chosen. An action added to the enum must hide the other panels as
				' well.
				EncryptionPanel.Visible = True
				CreateSignaturePanel.Visible = False
				DecryptionPanel.Visible = False
				VerifySignaturePanel.Visible = False

			Case PGPTaskActionEnum.Decrypt_File

				'Populate the decryption source file combobox, based on whether it should be populated with variables or file connection managers
				If DecryptionSourceFileIsVariable.Checked Then
					LoadStringVariablesIntoComboBox(DecryptionSourceFileCombobox, String.Empty, _taskHost.Variables)
				Else
					LoadFileConnectionManagers(DecryptionSourceFileCombobox, _connections, String.Empty, True)
				End If
				'Populate decryption destination combobox
				If DecryptionDestinationIsVariable.Checked Then
					LoadStringVariablesIntoComboBox(DecryptionDestinationFileCombobox, String.Empty, _taskHost.Variables)
				Else
					LoadFileConnectionManagers(DecryptionDestinationFileCombobox, _connections, String.Empty, False)
				End If
				'Populate private key combobox
				If DecryptionPrivateRingIsVariable.Checked Then
					LoadStringVariablesIntoComboBox(DecryptionPrivateKeyFileCombobox, String.Empty, _taskHost.Variables)
				Else
					LoadFileConnectionManagers(DecryptionPrivateKeyFileCombobox, _connections, String.Empty, True)
				End If
				'Populate verify signature public key combobox
				If DecryptionVerifySignatureIsVariable.Checked Then
					LoadStringVariablesIntoComboBox(DecryptionVerifySignatureCombobox, String.Empty, _taskHost.Variables)
				Else
					LoadFileConnectionManagers(DecryptionVerifySignatureCombobox, _connections, String.Empty, True)
				End If

				EncryptionPanel.Visible = False
				CreateSignaturePanel.Visible = False
				DecryptionPanel.Visible = True
				VerifySignaturePanel.Visible = False


			' This case shows its panel before filling the comboboxes, while the other cases fill
			' first. Nothing shown here depends on that order.
			Case PGPTaskActionEnum.Create_Signature_File
				CreateSignaturePanel.Visible = True
				EncryptionPanel.Visible = False
				DecryptionPanel.Visible = False
				VerifySignaturePanel.Visible = False

				'Populate the signature source file combobox, based on whether it should be populated with variables or file connection managers
				If SignatureSourceFileIsVariable.Checked Then
					LoadStringVariablesIntoComboBox(SignatureSourceFileCombobox, String.Empty, _taskHost.Variables)
				Else
					LoadFileConnectionManagers(SignatureSourceFileCombobox, _connections, String.Empty, True)
				End If
				'Populate signature destination combobox
				If SignatureDestinationFileIsVariable.Checked Then
					LoadStringVariablesIntoComboBox(SignatureDestinationFileCombobox, String.Empty, _taskHost.Variables)
				Else
					LoadFileConnectionManagers(SignatureDestinationFileCombobox, _connections, String.Empty, False)
				End If
				'Populate private key ring combobox
				If SignaturePrivateKeyRingIsVariable.Checked Then
					LoadStringVariablesIntoComboBox(SignaturePrivateKeyFileCombobox, String.Empty, _taskHost.Variables)
				Else
					LoadFileConnectionManagers(SignaturePrivateKeyFileCombobox, _connections, String.Empty, True)
				End If

			Case PGPTaskActionEnum.Verify_File_Signature
				CreateSignaturePanel.Visible = False
				EncryptionPanel.Visible = False
				DecryptionPanel.Visible = False
				VerifySignaturePanel.Visible = True


				'Populate verify signature source combobox
				If VerifySourceFileIsVariable.Checked Then
					LoadStringVariablesIntoComboBox(VerifySourceFileCombobox, String.Empty, _taskHost.Variables)
				Else
					LoadFileConnectionManagers(VerifySourceFileCombobox, _connections, String.Empty, True)
				End If
				'Populate signature file combobox
				If VerifySignatureFileIsVariable.Checked Then
					LoadStringVariablesIntoComboBox(VerifySignatureFileCombobox, String.Empty, _taskHost.Variables)
				Else
					LoadFileConnectionManagers(VerifySignatureFileCombobox, _connections, String.Empty, True)
				End If
				'Populate public key ring file combobox
				If VerifyPublicKeyRingIsVariable.Checked Then
					LoadStringVariablesIntoComboBox(VerifyPublicKeyRingFileCombobox, String.Empty, _taskHost.Variables)
				Else
					LoadFileConnectionManagers(VerifyPublicKeyRingFileCombobox, _connections, String.Empty, True)
				End If

				'Populate results variable combobox
				LoadVariablesIntoComboBox(VerifyResultsVariableCombobox, String.Empty, _taskHost.Variables, TypeCode.Boolean)

		End Select
	End Sub

	''' <summary>
	''' Runs after new keys are created. It reloads the encryption key list from the new public key
	''' ring's connection manager and then refills the public key combobox with that connection
	''' selected.
	''' </summary>
	Private Sub keyForm_KeysCreated(passPhraseFile As String, publicKeyRingFile As String) Handles keyForm.KeysCreated

		Try
			LoadEncryptionKeys(GetFileConnectionManager(_connections, publicKeyRingFile))
			LoadFileConnectionManagers(EncryptionPublicKeyFileCombobox, _connections, publicKeyRingFile, True)

			'Select the key check box option
			'The specified key ring is always the first item
			EncryptionKeyCheckedListbox.Items.Item(0).CheckState = System.Windows.Forms.CheckState.Checked
		Catch ex As System.Exception
			ShowErrorMessage(ex, "Error", Nothing, False)
		End Try

	End Sub

	''' <summary>
	''' The dialog closes with OK only when validation passes and the settings have been written.
	''' While there are validation errors, it stays open and lists them.
	''' </summary>
	Private Sub SaveButton_Click(sender As Object, e As EventArgs) Handles SaveButton.Click

		Try
			Dim validationErrors As String = IsValid()
			If validationErrors.Length > 0 Then
				Dim result As DialogResult = ShowMessage(validationErrors, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
			Else
				' SetProperties runs before DialogResult is set. If it throws, the Catch shows the
				' error and the dialog stays open with nothing confirmed.
				SetProperties()
				DialogResult = Windows.Forms.DialogResult.OK
			End If
		Catch ex As Exception
			ShowErrorMessage(ex, "Error", Nothing, False)
		End Try

	End Sub

	''' <summary>
	''' Returns an empty string when the input is valid; otherwise it returns one message per line.
	''' Only the selected action's panel is checked, so values left in hidden panels are not
	''' validated. An action with no matching case yields no errors.
	''' </summary>
	Private Function IsValid() As String

		Dim errors As String = String.Empty

		Select Case CType(ActionLookupEdit.GetColumnValue(ActionLookupEdit.Properties.Columns(0)), PGPTaskActionEnum)
			Case PGPTaskActionEnum.Encrypt_File
				errors &= IsValidEncrypt()
			Case PGPTaskActionEnum.Decrypt_File
				errors &= IsValidDecrypt()
			Case PGPTaskActionEnum.Create_Signature_File
				errors &= IsValidCreateSignature()
			Case PGPTaskActionEnum.Verify_File_Signature
				errors &= IsValidVerifySignature()
		End Select

		Return errors

	End Function

	''' <summary>
	''' An item equal to SelectNewVariable or SelectConnectionManager counts as nothing chosen. A
	''' combobox with no selected item makes its ToString call throw, and the exception reaches the
	''' handler in SaveButton_Click.
	''' </summary>
	Private Function IsValidVerifySignature() As String
		Dim errors As String = String.Empty
		'If the source is stored in a variable, make sure it is set with a variable
		If VerifySourceFileIsVariable.Checked Then
			If VerifySourceFileCombobox.SelectedItem.ToString = SelectNewVariable Then
				errors &= "Select a variable for the file to verify." & vbNewLine
			End If
			'Verify the source is set with a connection manager
		Else
			'Make sure the source component is selected
			If VerifySourceFileCombobox.SelectedItem.ToString = SelectConnectionManager Then
				errors &= "Select a connection manager for the file to verify." & vbNewLine
			End If
		End If

		'If the source is stored in a variable, make sure it is set with a variable
		If VerifySignatureFileIsVariable.Checked Then
			If VerifySignatureFileCombobox.SelectedItem.ToString = SelectNewVariable Then
				errors &= "Select a variable for the signature file." & vbNewLine
			End If
			'Verify the source is set with a connection manager
		Else
			'Make sure the source component is selected
			If VerifySignatureFileCombobox.SelectedItem.ToString = SelectConnectionManager Then
				errors &= "Select a connection manager for the signature file." & vbNewLine
			End If
		End If

		'If the source is stored in a variable, make sure it is set with a variable
		If VerifyPublicKeyRingIsVariable.Checked Then
			If VerifyPublicKeyRingFileCombobox.SelectedItem.ToString = SelectNewVariable Then
				errors &= "Select a variable for the public key ring file." & vbNewLine
			End If
			'Verify the source is set with a connection manager
		Else
			'Make sure the source component is selected
			If VerifyPublicKeyRingFileCombobox.SelectedItem.ToString = SelectConnectionManager Then
				errors &= "Select a connection manager for the public key ring file." & vbNewLine
			End If
		End If


		'Make sure the source component is selected
		If VerifyResultsVariableCombobox.SelectedItem.ToString = SelectNewVariable Then
			errors &= "Select a variable for the verification results." & vbNewLine
		End If

		Return errors
	End Function

	Private Function IsValidEncrypt() As String
		Dim errors As String = String.Empty

		'If the encryption source is stored in a variable, make sure it is set with a variable
		If EncryptionSourceStoredInVariableCheckbox.Checked Then
			If EncryptionSourceFileCombobox.SelectedItem.ToString = SelectNewVariable Then
				errors &= "Select a variable for the file to encrypt." & vbNewLine
			End If
			'Verify the source is set with a connection manager
		Else
			'Make sure the source component is selected
			If EncryptionSourceFileCombobox.SelectedItem.ToString = SelectConnectionManager Then
				errors &= "Select a connection manager for the file to encrypt." & vbNewLine
			End If
		End If

		'If the destination is stored in a variable, make sure it is set with a variable
		If EncryptionDestinationStoredInVariable.Checked Then
			If EncryptionDestinationFileCombobox.SelectedItem.ToString = SelectNewVariable Then
				errors &= "Select a variable for the destination of the encrypted file." & vbNewLine
			End If
			'Verify the destination is set with a connection manager
		Else
			'Make sure the source component is selected
			If EncryptionDestinationFileCombobox.SelectedItem.ToString = SelectConnectionManager Then
				errors &= "Select a connection manager for the destination of the encrypted file." & vbNewLine
			End If
		End If

		'If the public key ring location is stored in a variable, make sure it is set with a variable
		If EncryptionPublicKeyStoredInVariable.Checked Then
			If EncryptionPublicKeyFileCombobox.SelectedItem.ToString = SelectNewVariable Then
				errors &= "Select a variable for the public key ring file." & vbNewLine
			End If
			'Verify the destination is set with a connection manager
		Else
			'Make sure the source component is selected
			If EncryptionPublicKeyFileCombobox.SelectedItem.ToString = SelectConnectionManager Then
				errors &= "Select a connection manager for the public key ring file." & vbNewLine
			End If
		End If

		'Make sure at least one key is selected
		Dim keySelected As Boolean = False
		' At least one checked key is required. An empty key list therefore always produces this
		' error.
		For Each selectedKey As DevExpress.XtraEditors.Controls.CheckedListBoxItem In EncryptionKeyCheckedListbox.Items
			If selectedKey.CheckState = System.Windows.Forms.CheckState.Checked Then
				keySelected = True
				Exit For
			End If
		Next
		If Not keySelected Then
			errors &= "Select at least one key to encrypt the file with." & vbNewLine
		End If

		Return errors
	End Function

	Private Function IsValidCreateSignature() As String
		Dim errors As String = String.Empty

		'If the signature source is stored in a variable, make sure it is set with a variable
		If SignatureSourceFileIsVariable.Checked Then
			If SignatureSourceFileCombobox.SelectedItem.ToString = SelectNewVariable Then
				errors &= "Select a variable for the file to sign." & vbNewLine
			End If
			'Verify the source is set with a connection manager
		Else
			'Make sure the source component is selected
			If SignatureSourceFileCombobox.SelectedItem.ToString = SelectConnectionManager Then
				errors &= "Select a connection manager for the file to sign." & vbNewLine
			End If
		End If

		'If the signature destination is stored in a variable, make sure it is set with a variable
		If SignatureDestinationFileIsVariable.Checked Then
			If SignatureDestinationFileCombobox.SelectedItem.ToString = SelectNewVariable Then
				errors &= "Select a variable for the destination of the signed file." & vbNewLine
			End If
			'Verify the destination is set with a connection manager
		Else
			'Make sure the source component is selected
			If SignatureDestinationFileCombobox.SelectedItem.ToString = SelectConnectionManager Then
				errors &= "Select a connection manager for the destination of the signed file." & vbNewLine
			End If
		End If

		'If the private key ring is stored in a variable, make sure it is set with a variable
		If SignaturePrivateKeyRingIsVariable.Checked Then
			If SignaturePrivateKeyFileCombobox.SelectedItem.ToString = SelectNewVariable Then
				errors &= "Select a variable for the private key ring file." & vbNewLine
			End If
			'Verify the destination is set with a connection manager
		Else
			'Make sure the source component is selected
			If SignaturePrivateKeyFileCombobox.SelectedItem.ToString = SelectConnectionManager Then
				errors &= "Select a connection manager for the private key ring file." & vbNewLine
			End If
		End If

		' The private key is checked only for being unset; any selected value passes.
		If SignaturePrivateKeyLookupEdit.EditValue Is Nothing Then
			errors &= "Select a private key" & vbNewLine
		End If

		Return errors
	End Function

	Private Function IsValidDecrypt() As String
		Dim errors As String = String.Empty
		'If the decryption source is stored in a variable, make sure it is set with a variable
		If DecryptionSourceFileIsVariable.Checked Then
			If DecryptionSourceFileCombobox.SelectedItem.ToString = SelectNewVariable Then
				errors &= "Select a variable for the file to decrypt." & vbNewLine
			End If
			'Verify the source is set with a connection manager
		Else
			'Make sure the source component is selected
			If DecryptionSourceFileCombobox.SelectedItem.ToString = SelectConnectionManager Then
				errors &= "Select a connection manager for the file to decrypt." & vbNewLine
			End If
		End If

		'If the destination is stored in a variable, make sure it is set with a variable
		If DecryptionDestinationIsVariable.Checked Then
			If DecryptionDestinationFileCombobox.SelectedItem.ToString = SelectNewVariable Then
				errors &= "Select a variable for the destination of the decrypted file." & vbNewLine
			End If
			'Verify the destination is set with a connection manager
		Else
			'Make sure the source component is selected
			If DecryptionDestinationFileCombobox.SelectedItem.ToString = SelectConnectionManager Then
				errors &= "Select a connection manager for the destination of the decrypted file." & vbNewLine
			End If
		End If

		'If the private key ring is stored in a variable, make sure it is set with a variable
		If DecryptionPrivateRingIsVariable.Checked Then
			If DecryptionPrivateKeyFileCombobox.SelectedItem.ToString = SelectNewVariable Then
				errors &= "Select a variable for the private key ring file." & vbNewLine
			End If
			'Verify the destination is set with a connection manager
		Else
			'Make sure the source component is selected
			If DecryptionPrivateKeyFileCombobox.SelectedItem.ToString = SelectConnectionManager Then
				errors &= "Select a connection manager for the private key ring file." & vbNewLine
			End If
		End If

		'If the public key ring location is stored in a variable, make sure it is set with a variable
		If DecryptionVerifySignatureCheckbox.Checked Then
			If DecryptionVerifySignatureIsVariable.Checked Then
				If DecryptionVerifySignatureCombobox.SelectedItem.ToString = SelectNewVariable Then
					errors &= "Select a variable for the verify signature public key ring file." & vbNewLine
				End If
				'Verify the destination is set with a connection manager
			Else
				'Make sure the source component is selected
				If DecryptionVerifySignatureCombobox.SelectedItem.ToString = SelectConnectionManager Then
					errors &= "Select a connection manager for the verify signature public key ring file." & vbNewLine
				End If
			End If
		End If

		Return errors
	End Function

End Class
End Namespace
