' Copies a PGP task's saved settings into this form's controls when it opens, and fills the key
' pickers from key ring files. The Load handler calls FormLoading, which restores the task action,
' reads it back from ActionLookupEdit, and then calls one of four loaders: encryption, decryption,
' signing or verification. Each loader pulls named values from the shared _task object through
' SharedMethods.GetProperty and writes only those that are present and non-empty, so controls keep
' their current state for anything unset. The two Browsed methods turn the Int64-keyed
' dictionaries returned by PGPMethods into list items whose values are the key ids the loaders
' later match against.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls

Namespace PGPTask.UI
Partial Public Class PGPTaskForm
    Inherits BaseForm

    'load public key ring list into encryption key list box
    Private Sub BrowsedPGPEncryptionPublicKeyFile(ByVal filename As String)
        ' Clearing first makes each browse replace the list instead of adding to it, so choosing a
        ' different public key ring file leaves only that file's keys.
        EncryptionKeyCheckedListbox.Items.Clear()
        Dim _list As Dictionary(Of Int64, String) = PGPMethods.GetPublicKeysListFromFile(filename)
        For Each item As KeyValuePair(Of Int64, String) In _list
            ' Each key id becomes the item value and its text becomes the shown description. Items
            ' start unchecked, and LoadEncryptionProperties checks them later by comparing each
            ' value's string form with the saved ids.
            EncryptionKeyCheckedListbox.Items.Add(item.Key, item.Value)
        Next
    End Sub

    'load secret key ring lookup value
    Private Sub BrowsedPGPSignaturePublicKeyFile(ByVal filename As String, ByVal lookupEdit As LookUpEdit)
        Try
            ' Columns are cleared before being added again so the hidden value column always sits
            ' at index 0 and the caption column at index 1, which the steps below address by
            ' position.
            lookupEdit.Properties.Columns.Clear()

            Dim _list As Dictionary(Of Int64, String) = PGPMethods.GetSecretKeysListFromFile(filename)

            ' Wrapping each entry in a ListItem gives the lookup named Value and Text properties
            ' to bind its columns, ValueMember and DisplayMember to.
            Dim dataSource As New List(Of ListItem)
            For Each item As KeyValuePair(Of Int64, String) In _list
                dataSource.Add(New ListItem() With {.Value = item.Key, .Text = item.Value})
            Next

            lookupEdit.Properties.Columns.Add(New LookUpColumnInfo("Value"))
            ' Hiding the id column shows only the key text in the dropdown, while EditValue still
            ' holds the Int64 id.
            lookupEdit.Properties.Columns(0).Visible = False

            lookupEdit.Properties.Columns.Add(New LookUpColumnInfo("Text"))
            lookupEdit.Properties.Columns(1).Caption = "Select Key"

            lookupEdit.Properties.DisplayMember = "Text"
            lookupEdit.Properties.ValueMember = "Value"
            ' The data source is bound after the members are set, so the lookup can resolve an
            ' EditValue such as 42 to the row whose Value is 42 and show that row's Text.
            lookupEdit.Properties.DataSource = dataSource

        Catch ex As Exception
            ' Any failure while reading the key ring or building the list is shown in a message
            ' box instead of being passed to the caller.
            MessageHandler.ShowErrorMessage(ex, "Error", Nothing, False)
        End Try
    End Sub

    ' <summary>
    ' Handles form load event
    ' </summary>
    Private Sub PGPTaskForm_Load(Sender As Object, E As EventArgs) Handles MyBase.Load

        Try

            ' EnableLoadEvents runs before FormLoading, so whatever it sets up is already in place
            ' while the controls receive their saved values.
            EnableLoadEvents()
            FormLoading()

            TaskNameLabel.Text = "Open PGP Task"
            TaskDescriptionLabel.Text = "Configure the properties below to use OpenPGP in your SSIS Package."

            'set PGP icon
            IconPictureBox.Image = CType(My.Resources.ResourceManager.GetObject("pgp_icon_small"), Image)

        Catch ex As Exception
            ' This catch also handles exceptions raised inside FormLoading and the loaders it
            ' calls, because they run within this Try.
            MessageHandler.ShowErrorMessage(ex, "Error", Nothing, False)
        End Try

    End Sub

	'load PGP properties
	Private Sub FormLoading()
		
		'load browse action
		If SharedMethods.GetProperty(_task, "TaskAction") IsNot Nothing Then
			' The two checks skip both a missing property and one whose text is empty, so an unset
			' action leaves the lookup's existing selection unchanged.
			If SharedMethods.GetProperty(_task, "TaskAction").ToString.Length > 0 Then
				ActionLookupEdit.EditValue = CType(SharedMethods.GetProperty(_task, "TaskAction"), Enums.PGPTaskActionEnum)
			End If
		End If

		
		'load browse action data
		Select Case CType(ActionLookupEdit.GetColumnValue(ActionLookupEdit.Properties.Columns(0)), Enums.PGPTaskActionEnum)
			'load encryption data
			Case Enums.PGPTaskActionEnum.Encrypt_File
				' The branch is chosen from the lookup's current row rather than from the raw
				' property, so it reflects either the restored action or whatever the lookup
				' already held. A value that matches none of the four cases loads nothing.
				LoadEncryptionProperties()
			'load decryption data
			Case Enums.PGPTaskActionEnum.Decrypt_File
				LoadDecryptionProperties()
			'load signature data
			Case Enums.PGPTaskActionEnum.Create_Signature_File
				LoadSignatureProperties()
			Case Enums.PGPTaskActionEnum.Verify_File_Signature
				LoadVerificationProperties()
		End Select
	End Sub

	'this method loads the Signature properties
	Private Sub LoadSignatureProperties()

		'load SourceFileIsVariable
		If SharedMethods.GetProperty(_task, "SourceFileIsVariable") IsNot Nothing Then
			' Every property below uses the same guard: it is read once to test for Nothing, again
			' to test for empty text, and a third time to convert. The empty-text test matters
			' because Convert.ToBoolean throws a FormatException on an empty string, so a stored
			' "" would otherwise stop the whole load.
			If SharedMethods.GetProperty(_task, "SourceFileIsVariable").ToString.Length > 0 Then
				SignatureSourceFileIsVariable.Checked = Convert.ToBoolean(SharedMethods.GetProperty(_task, "SourceFileIsVariable"))
			End If
		End If

		'load SourceFile
		If SharedMethods.GetProperty(_task, "SourceFile") IsNot Nothing Then
			If SharedMethods.GetProperty(_task, "SourceFile").ToString.Length > 0 Then
				SignatureSourceFileCombobox.SelectedItem = SharedMethods.GetProperty(_task, "SourceFile").ToString
			End If
		End If

		'load DestinationFileIsVariable
		If SharedMethods.GetProperty(_task, "DestinationFileIsVariable") IsNot Nothing Then
			If SharedMethods.GetProperty(_task, "DestinationFileIsVariable").ToString.Length > 0 Then
				SignatureDestinationFileIsVariable.Checked = Convert.ToBoolean(SharedMethods.GetProperty(_task, "DestinationFileIsVariable"))
			End If
		End If

		'load DestinationFile
		If SharedMethods.GetProperty(_task, "DestinationFile") IsNot Nothing Then
			If SharedMethods.GetProperty(_task, "DestinationFile").ToString.Length > 0 Then
				SignatureDestinationFileCombobox.SelectedItem = SharedMethods.GetProperty(_task, "DestinationFile").ToString
			End If
		End If

		'load PrivateKeyRingIsVariable
		If SharedMethods.GetProperty(_task, "PrivateKeyRingIsVariable") IsNot Nothing Then
			If SharedMethods.GetProperty(_task, "PrivateKeyRingIsVariable").ToString.Length > 0 Then
				SignaturePrivateKeyRingIsVariable.Checked = Convert.ToBoolean(SharedMethods.GetProperty(_task, "PrivateKeyRingIsVariable"))
			End If
		End If

		'load PrivateKeyRing
		If SharedMethods.GetProperty(_task, "PrivateKeyRing") IsNot Nothing Then
			If SharedMethods.GetProperty(_task, "PrivateKeyRing").ToString.Length > 0 Then
				SignaturePrivateKeyFileCombobox.SelectedItem = SharedMethods.GetProperty(_task, "PrivateKeyRing").ToString
			End If
		End If

		'load Password
		If SharedMethods.GetProperty(_task, "Password") IsNot Nothing Then
			If SharedMethods.GetProperty(_task, "Password").ToString.Length > 0 Then
				' The password is written only when one is stored, so an empty stored value leaves
				' whatever the textbox already contains.
				SignaturePrivateKeyPassword.Text = SharedMethods.GetProperty(_task, "Password").ToString
			End If
		End If

		'load OverwriteExistingFile
		If SharedMethods.GetProperty(_task, "OverwriteExistingFile") IsNot Nothing Then
			If SharedMethods.GetProperty(_task, "OverwriteExistingFile").ToString.Length > 0 Then
				SignatureDestinationOverwriteFile.Checked = Convert.ToBoolean(SharedMethods.GetProperty(_task, "OverwriteExistingFile"))
			End If
		End If

		'load OutputAsAscii
		If SharedMethods.GetProperty(_task, "OutputAsAscii") IsNot Nothing Then
			If SharedMethods.GetProperty(_task, "OutputAsAscii").ToString.Length > 0 Then
				SignatureDestinationOutputAsAscii.Checked = Convert.ToBoolean(SharedMethods.GetProperty(_task, "OutputAsAscii"))
			End If
		End If

		'load IncludeFileData
		If SharedMethods.GetProperty(_task, "IncludeFileData") IsNot Nothing Then
			If SharedMethods.GetProperty(_task, "IncludeFileData").ToString.Length > 0 Then
				SignatureDestinationIncludeFileData.Checked = Convert.ToBoolean(SharedMethods.GetProperty(_task, "IncludeFileData"))
			End If
		End If

		'load SelectedKeys
		If SharedMethods.GetProperty(_task, "SelectedKeys") IsNot Nothing Then
			If SharedMethods.GetProperty(_task, "SelectedKeys").ToString.Length > 0 Then
				' Here SelectedKeys is read as a single id rather than the semicolon list used for
				' encryption. Converting it to Int64 matches the Value type bound by
				' BrowsedPGPSignaturePublicKeyFile, so "42" becomes 42L and selects the row with
				' that id.
				SignaturePrivateKeyLookupEdit.EditValue = Convert.ToInt64(SharedMethods.GetProperty(_task, "SelectedKeys"))
			End If
		End If

	End Sub

	''' <summary>
	''' Restores the decryption settings. The public key ring used to check an embedded signature is
	''' read only when signature verification is turned on.
	''' </summary>
	Private Sub LoadDecryptionProperties()

		'load SourceFileIsVariable
		If SharedMethods.GetProperty(_task, "SourceFileIsVariable") IsNot Nothing Then
			If SharedMethods.GetProperty(_task, "SourceFileIsVariable").ToString.Length > 0 Then
				DecryptionSourceFileIsVariable.Checked = Convert.ToBoolean(SharedMethods.GetProperty(_task, "SourceFileIsVariable"))
			End If
		End If

		'load SourceFile
		If SharedMethods.GetProperty(_task, "SourceFile") IsNot Nothing Then
			If SharedMethods.GetProperty(_task, "SourceFile").ToString.Length > 0 Then
				DecryptionSourceFileCombobox.SelectedItem = SharedMethods.GetProperty(_task, "SourceFile").ToString
			End If
		End If

		'load DestinationFileIsVariable
		If SharedMethods.GetProperty(_task, "DestinationFileIsVariable") IsNot Nothing Then
			If SharedMethods.GetProperty(_task, "DestinationFileIsVariable").ToString.Length > 0 Then
				DecryptionDestinationIsVariable.Checked = Convert.ToBoolean(SharedMethods.GetProperty(_task, "DestinationFileIsVariable"))
			End If
		End If

		'load DestinationFile
		If SharedMethods.GetProperty(_task, "DestinationFile") IsNot Nothing Then
			If SharedMethods.GetProperty(_task, "DestinationFile").ToString.Length > 0 Then
				DecryptionDestinationFileCombobox.SelectedItem = SharedMethods.GetProperty(_task, "DestinationFile").ToString
			End If
		End If

		'load PrivateKeyRingIsVariable
		If SharedMethods.GetProperty(_task, "PrivateKeyRingIsVariable") IsNot Nothing Then
			If SharedMethods.GetProperty(_task, "PrivateKeyRingIsVariable").ToString.Length > 0 Then
				DecryptionPrivateRingIsVariable.Checked = Convert.ToBoolean(SharedMethods.GetProperty(_task, "PrivateKeyRingIsVariable"))
			End If
		End If

		'load PrivateKeyRing
		If SharedMethods.GetProperty(_task, "PrivateKeyRing") IsNot Nothing Then
			If SharedMethods.GetProperty(_task, "PrivateKeyRing").ToString.Length > 0 Then
				DecryptionPrivateKeyFileCombobox.SelectedItem = SharedMethods.GetProperty(_task, "PrivateKeyRing").ToString
			End If
		End If

		'load Password
		If SharedMethods.GetProperty(_task, "Password") IsNot Nothing Then
			If SharedMethods.GetProperty(_task, "Password").ToString.Length > 0 Then
				DecryptionPasswordTextbox.Text = SharedMethods.GetProperty(_task, "Password").ToString
			End If
		End If

		'load VerifySignature
		If SharedMethods.GetProperty(_task, "VerifySignature") IsNot Nothing Then
			If SharedMethods.GetProperty(_task, "VerifySignature").ToString.Length > 0 Then
				' This checkbox must be set before the verification block below, because that
				' block tests its state to decide whether to load the public key ring settings.
				DecryptionVerifySignatureCheckbox.Checked = Convert.ToBoolean(SharedMethods.GetProperty(_task, "VerifySignature"))
			End If
		End If

		'load OverwriteExistingFile
		If SharedMethods.GetProperty(_task, "OverwriteExistingFile") IsNot Nothing Then
			If SharedMethods.GetProperty(_task, "OverwriteExistingFile").ToString.Length > 0 Then
				DecryptionOverwriteDestinationFile.Checked = Convert.ToBoolean(SharedMethods.GetProperty(_task, "OverwriteExistingFile"))
			End If
		End If


		'load verify signature
		If DecryptionVerifySignatureCheckbox.Checked Then

			'load PublicKeyRingIsVariable
			If SharedMethods.GetProperty(_task, "PublicKeyRingIsVariable") IsNot Nothing Then
				' With verification off, PublicKeyRingIsVariable and PublicKeyRing are left
				' untouched even if the task holds values for them.
				If SharedMethods.GetProperty(_task, "PublicKeyRingIsVariable").ToString.Length > 0 Then
					DecryptionVerifySignatureIsVariable.Checked = Convert.ToBoolean(SharedMethods.GetProperty(_task, "PublicKeyRingIsVariable"))
				End If
			End If

			'load PublicKeyRing
			If SharedMethods.GetProperty(_task, "PublicKeyRing") IsNot Nothing Then
				If SharedMethods.GetProperty(_task, "PublicKeyRing").ToString.Length > 0 Then
					DecryptionVerifySignatureCombobox.SelectedItem = SharedMethods.GetProperty(_task, "PublicKeyRing").ToString
				End If
			End If
		End If

	End Sub

	'this method loads the encryption properties
	Private Sub LoadEncryptionProperties()

		'load SourceFileIsVariable
		If SharedMethods.GetProperty(_task, "SourceFileIsVariable") IsNot Nothing Then
			If SharedMethods.GetProperty(_task, "SourceFileIsVariable").ToString.Length > 0 Then
				EncryptionSourceStoredInVariableCheckbox.Checked = Convert.ToBoolean(SharedMethods.GetProperty(_task, "SourceFileIsVariable"))
			End If
		End If

		'load SourceFile
		If SharedMethods.GetProperty(_task, "SourceFile") IsNot Nothing Then
			If SharedMethods.GetProperty(_task, "SourceFile").ToString.Length > 0 Then
				EncryptionSourceFileCombobox.SelectedItem = SharedMethods.GetProperty(_task, "SourceFile").ToString
			End If
		End If

		'load SourceFileIsSigned
		If SharedMethods.GetProperty(_task, "SourceFileIsSigned") IsNot Nothing Then
			If SharedMethods.GetProperty(_task, "SourceFileIsSigned").ToString.Length > 0 Then
				EncryptionSourceFileSignedCheckbox.Checked = Convert.ToBoolean(SharedMethods.GetProperty(_task, "SourceFileIsSigned"))
			End If
		End If

		'load DestinationFileIsVariable
		If SharedMethods.GetProperty(_task, "DestinationFileIsVariable") IsNot Nothing Then
			If SharedMethods.GetProperty(_task, "DestinationFileIsVariable").ToString.Length > 0 Then
				EncryptionDestinationStoredInVariable.Checked = Convert.ToBoolean(SharedMethods.GetProperty(_task, "DestinationFileIsVariable"))
			End If
		End If

		'load DestinationFile
		If SharedMethods.GetProperty(_task, "DestinationFile") IsNot Nothing Then
			If SharedMethods.GetProperty(_task, "DestinationFile").ToString.Length > 0 Then
				EncryptionDestinationFileCombobox.SelectedItem = SharedMethods.GetProperty(_task, "DestinationFile").ToString
			End If
		End If

		'load OverwriteExistingFile
		If SharedMethods.GetProperty(_task, "OverwriteExistingFile") IsNot Nothing Then
			If SharedMethods.GetProperty(_task, "OverwriteExistingFile").ToString.Length > 0 Then
				EncryptionOverwriteDestination.Checked = Convert.ToBoolean(SharedMethods.GetProperty(_task, "OverwriteExistingFile"))
			End If
		End If

		'load OutputAsAscii
		If SharedMethods.GetProperty(_task, "OutputAsAscii") IsNot Nothing Then
			If SharedMethods.GetProperty(_task, "OutputAsAscii").ToString.Length > 0 Then
				EncryptionOutputAsAsciiCheckbox.Checked = Convert.ToBoolean(SharedMethods.GetProperty(_task, "OutputAsAscii"))
			End If
		End If

		'load RemoveSource
		If SharedMethods.GetProperty(_task, "RemoveSource") IsNot Nothing Then
			If SharedMethods.GetProperty(_task, "RemoveSource").ToString.Length > 0 Then
				EncryptionRemoveSourceFileCheckbox.Checked = Convert.ToBoolean(SharedMethods.GetProperty(_task, "RemoveSource"))
			End If
		End If

		'load UseOldFormat
		If SharedMethods.GetProperty(_task, "UseOldFormat") IsNot Nothing Then
			If SharedMethods.GetProperty(_task, "UseOldFormat").ToString.Length > 0 Then
				EncryptionUseOldFormatCheckbox.Checked = Convert.ToBoolean(SharedMethods.GetProperty(_task, "UseOldFormat"))
			End If
		End If

		'load PublicKeyRingIsVariable
		If SharedMethods.GetProperty(_task, "PublicKeyRingIsVariable") IsNot Nothing Then
			If SharedMethods.GetProperty(_task, "PublicKeyRingIsVariable").ToString.Length > 0 Then
				EncryptionPublicKeyStoredInVariable.Checked = Convert.ToBoolean(SharedMethods.GetProperty(_task, "PublicKeyRingIsVariable"))
			End If
		End If

		'load PublicKeyRing
		If SharedMethods.GetProperty(_task, "PublicKeyRing") IsNot Nothing Then
			If SharedMethods.GetProperty(_task, "PublicKeyRing").ToString.Length > 0 Then
				EncryptionPublicKeyFileCombobox.SelectedItem = SharedMethods.GetProperty(_task, "PublicKeyRing").ToString
			End If
		End If

		'load SelectedKeys
		If SharedMethods.GetProperty(_task, "SelectedKeys") IsNot Nothing Then
			If SharedMethods.GetProperty(_task, "SelectedKeys").ToString.Length > 0 Then
				' SelectedKeys holds one or more key ids joined by semicolons. For example,
				' "123;456" splits into "123" and "456".
				Dim _selectedKey As String() = SharedMethods.GetProperty(_task, "SelectedKeys").ToString.Split(";"c)
				For Each item As String In _selectedKey
					' Each saved id is compared with every item currently in the list, so only
					' keys already loaded from a public key ring can be checked. Ids with no
					' matching item are ignored, and a trailing semicolon produces an empty entry
					' that matches nothing.
					For Each k As CheckedListBoxItem In EncryptionKeyCheckedListbox.Items
						' The comparison uses the text form of the Int64 value, so "123" matches
						' an item whose value is 123 but "0123" does not.
						If k.Value.ToString = item Then
							k.CheckState = CheckState.Checked
						End If
					Next
				Next

				'update public key value
				If SharedMethods.GetProperty(_task, "PublicKeyRing") IsNot Nothing Then
					' The public key ring selection is assigned again after the checks, this time
					' guarded only against Nothing, using the same stored value read earlier in
					' this method.
					EncryptionPublicKeyFileCombobox.SelectedItem = SharedMethods.GetProperty(_task, "PublicKeyRing").ToString
				End If

			End If
		End If


	End Sub

End Class
End Namespace
