' Fills the PGP task editor from the properties stored on the task host when the form loads, and
' rebuilds its file pickers whenever the chosen action changes. On load, the stored action is
' restored into the action lookup. One of four loaders (encryption, decryption, signature
' creation, signature verification) then copies a shared set of property names into that action's
' own controls. The same property name can feed different controls per action: DestinationFile is
' the output file for encryption but the signature file for verification. The action-change
' handler fills each picker with either string variables or file connection managers, depending on
' its IsVariable checkbox, and shows only that action's panel.
Imports System
Imports System.Data.SqlClient
Imports Microsoft.DataWarehouse.Design
Imports Microsoft.SqlServer.Dts.Runtime
Imports GarbeNix.Common
Imports System.Windows.Forms

Namespace PGPTask.UI
    Partial Public Class PGPTaskForm
        Inherits ZENMEFEN.TaskFactory.BaseForm


#Region " Form Events / Handlers "

        ''' <summary>
        ''' Runs when the form is shown. Every step sits inside one Try, so an exception from any
        ''' step skips all the steps after it.
        ''' </summary>
        Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
            Try

                ' The action lookup must hold its rows before LoadPackageProperties runs, because
                ' both restoring the stored action and choosing the loader read the lookup's
                ' current row.
                LoadPGPActionComboBox()

                ' Because this runs before the header labels and icon are set, a stored value that
                ' fails to convert leaves the header unset as well as the remaining controls.
                LoadPackageProperties()

                Me.TaskNameLabel.Text = "Open PGP Task"

                Me.TaskDescriptionLabel.Text = "Configure the properties below to use OpenPGP in your SSIS Package."

                ' ResourceManager.GetObject returns Nothing for an unknown resource name, so a
                ' missing icon leaves the picture box empty rather than raising an error.
                Me.IconPictureBox.Image = CType(My.Resources.ResourceManager.GetObject("pgp_icon_small"), System.Drawing.Image)

            Catch ex As Exception
                ' Reports the failure instead of letting it escape the Load event. The form still
                ' opens, keeping whatever controls were set before the exception.
                MessageHandler.ShowErrorMessage(ex, "Error", Nothing, False)
            End Try
        End Sub

        ''' <summary>
        ''' Restores the stored action and then hands off to that action's loader. If no action is
        ''' stored, the loader chosen is the one for whatever action the lookup already shows.
        ''' </summary>
        Private Sub LoadPackageProperties()
            ' The stored action is applied only when it is present and its text is non-empty, so a
            ' task with no saved action keeps the lookup's default selection.
            If SharedMethods.GetProperty(mTaskHost, "TaskAction") IsNot Nothing AndAlso _
             SharedMethods.GetProperty(mTaskHost, "TaskAction").ToString.Length > 0 Then
                ' The stored value is converted to Int32 and cast to the action enum, so text that
                ' is not a number throws here and is caught by the Load handler. Assigning
                ' EditValue raises EditValueChanged when the value changes, and that handler fills
                ' the pickers the loader below selects items in.
                Me.ActionLookupEdit.EditValue = CType(CType(SharedMethods.GetProperty(mTaskHost, "TaskAction"), System.Int32), ZENMEFEN.TaskFactory.Enums.PGPTaskActionEnum)
            End If

            ' Dispatches on column 0 of the lookup's current row, read as the action enum. A value
            ' matching none of the four cases loads no settings.
            Select Case CType(Me.ActionLookupEdit.GetColumnValue(Me.ActionLookupEdit.Properties.Columns(0)), ZENMEFEN.TaskFactory.Enums.PGPTaskActionEnum)
                Case Enums.PGPTaskActionEnum.Encrypt_File
                    LoadEncryptionForm()
                Case Enums.PGPTaskActionEnum.Decrypt_File
                    LoadDecryptionForm()
                Case Enums.PGPTaskActionEnum.Create_Signature_File
                    LoadCreateSignatureForm()
                Case Enums.PGPTaskActionEnum.Verify_File_Signature
                    LoadVerifyForm()
            End Select

        End Sub

        ''' <summary>
        ''' Copies the create-signature settings into the signature panel. Each property is applied
        ''' only if present with non-empty text, so a missing or blank setting leaves its control at
        ''' its designer default. Boolean settings go through Convert.ToBoolean, which accepts
        ''' "True" or "False" text but throws on other text, ending the whole load.
        ''' </summary>
        Private Sub LoadCreateSignatureForm()
            If SharedMethods.GetProperty(mTaskHost, "SourceFileIsVariable") IsNot Nothing AndAlso _
                        SharedMethods.GetProperty(mTaskHost, "SourceFileIsVariable").ToString.Length > 0 Then
                Me.SignatureSourceFileIsVariable.Checked = Convert.ToBoolean(SharedMethods.GetProperty(mTaskHost, "SourceFileIsVariable"))
            End If

            If SharedMethods.GetProperty(mTaskHost, "SourceFile") IsNot Nothing AndAlso _
                SharedMethods.GetProperty(mTaskHost, "SourceFile").ToString.Length > 0 Then
                ' Selecting by name relies on the combo already holding that name as an item. The
                ' action-change handler supplies those items from variables or file connections.
                Me.SignatureSourceFileCombobox.SelectedItem = SharedMethods.GetProperty(mTaskHost, "SourceFile").ToString
            End If

            If SharedMethods.GetProperty(mTaskHost, "DestinationFileIsVariable") IsNot Nothing AndAlso _
                SharedMethods.GetProperty(mTaskHost, "DestinationFileIsVariable").ToString.Length > 0 Then
                Me.SignatureDestinationFileIsVariable.Checked = Convert.ToBoolean(SharedMethods.GetProperty(mTaskHost, "DestinationFileIsVariable"))
            End If

            If SharedMethods.GetProperty(mTaskHost, "DestinationFile") IsNot Nothing AndAlso _
                SharedMethods.GetProperty(mTaskHost, "DestinationFile").ToString.Length > 0 Then
                Me.SignatureDestinationFileCombobox.SelectedItem = SharedMethods.GetProperty(mTaskHost, "DestinationFile").ToString
            End If

            If SharedMethods.GetProperty(mTaskHost, "PrivateKeyRingIsVariable") IsNot Nothing AndAlso _
                SharedMethods.GetProperty(mTaskHost, "PrivateKeyRingIsVariable").ToString.Length > 0 Then
                Me.SignaturePrivateKeyRingIsVariable.Checked = Convert.ToBoolean(SharedMethods.GetProperty(mTaskHost, "PrivateKeyRingIsVariable"))
            End If

            If SharedMethods.GetProperty(mTaskHost, "PrivateKeyRing") IsNot Nothing AndAlso _
                SharedMethods.GetProperty(mTaskHost, "PrivateKeyRing").ToString.Length > 0 Then
                Me.SignaturePrivateKeyFileCombobox.SelectedItem = SharedMethods.GetProperty(mTaskHost, "PrivateKeyRing").ToString
            End If

            If SharedMethods.GetProperty(mTaskHost, "Password") IsNot Nothing AndAlso _
                SharedMethods.GetProperty(mTaskHost, "Password").ToString.Length > 0 Then
                ' Password is a shared property name: for Decrypt_File the same stored value fills
                ' the decryption password box instead.
                Me.SignaturePrivateKeyPassword.Text = SharedMethods.GetProperty(mTaskHost, "Password").ToString
            End If

            If SharedMethods.GetProperty(mTaskHost, "OverwriteExistingFile") IsNot Nothing AndAlso _
                SharedMethods.GetProperty(mTaskHost, "OverwriteExistingFile").ToString.Length > 0 Then
                Me.SignatureDestinationOverwriteFile.Checked = Convert.ToBoolean(SharedMethods.GetProperty(mTaskHost, "OverwriteExistingFile"))
            End If

            If SharedMethods.GetProperty(mTaskHost, "OutputAsAscii") IsNot Nothing AndAlso _
                SharedMethods.GetProperty(mTaskHost, "OutputAsAscii").ToString.Length > 0 Then
                Me.SignatureDestinationOutputAsAscii.Checked = Convert.ToBoolean(SharedMethods.GetProperty(mTaskHost, "OutputAsAscii"))
            End If

            If SharedMethods.GetProperty(mTaskHost, "IncludeFileData") IsNot Nothing AndAlso _
                SharedMethods.GetProperty(mTaskHost, "IncludeFileData").ToString.Length > 0 Then
                Me.SignatureDestinationIncludeFileData.Checked = Convert.ToBoolean(SharedMethods.GetProperty(mTaskHost, "IncludeFileData"))
            End If

            If SharedMethods.GetProperty(mTaskHost, "SelectedKeys") IsNot Nothing AndAlso _
                SharedMethods.GetProperty(mTaskHost, "SelectedKeys").ToString.Length > 0 Then
                ' For signing, SelectedKeys holds one key id, converted to Int64 for the key
                ' lookup. The encryption loader reads the same property as a semicolon-separated
                ' list, so a value such as "12;40" would make Convert.ToInt64 throw here.
                Me.SignaturePrivateKeyLookupEdit.EditValue = Convert.ToInt64(SharedMethods.GetProperty(mTaskHost, "SelectedKeys"))
            End If
        End Sub

        ''' <summary>
        ''' Copies the decryption settings into the decryption panel, using the same
        ''' present-and-non-empty guard as the other loaders. The public key ring settings come last
        ''' because whether they are read depends on the VerifySignature checkbox restored just
        ''' before them.
        ''' </summary>
        Private Sub LoadDecryptionForm()
            If SharedMethods.GetProperty(mTaskHost, "SourceFileIsVariable") IsNot Nothing AndAlso _
                        SharedMethods.GetProperty(mTaskHost, "SourceFileIsVariable").ToString.Length > 0 Then
                Me.DecryptionSourceFileIsVariable.Checked = Convert.ToBoolean(SharedMethods.GetProperty(mTaskHost, "SourceFileIsVariable"))
            End If

            If SharedMethods.GetProperty(mTaskHost, "SourceFile") IsNot Nothing AndAlso _
                SharedMethods.GetProperty(mTaskHost, "SourceFile").ToString.Length > 0 Then
                Me.DecryptionSourceFileCombobox.SelectedItem = SharedMethods.GetProperty(mTaskHost, "SourceFile").ToString
            End If

            If SharedMethods.GetProperty(mTaskHost, "DestinationFileIsVariable") IsNot Nothing AndAlso _
                SharedMethods.GetProperty(mTaskHost, "DestinationFileIsVariable").ToString.Length > 0 Then
                Me.DecryptionDestinationIsVariable.Checked = Convert.ToBoolean(SharedMethods.GetProperty(mTaskHost, "DestinationFileIsVariable"))
            End If

            If SharedMethods.GetProperty(mTaskHost, "DestinationFile") IsNot Nothing AndAlso _
                SharedMethods.GetProperty(mTaskHost, "DestinationFile").ToString.Length > 0 Then
                Me.DecryptionDestinationFileCombobox.SelectedItem = SharedMethods.GetProperty(mTaskHost, "DestinationFile").ToString
            End If

            If SharedMethods.GetProperty(mTaskHost, "PrivateKeyRingIsVariable") IsNot Nothing AndAlso _
                SharedMethods.GetProperty(mTaskHost, "PrivateKeyRingIsVariable").ToString.Length > 0 Then
                Me.DecryptionPrivateRingIsVariable.Checked = Convert.ToBoolean(SharedMethods.GetProperty(mTaskHost, "PrivateKeyRingIsVariable"))
            End If

            If SharedMethods.GetProperty(mTaskHost, "PrivateKeyRing") IsNot Nothing AndAlso _
                SharedMethods.GetProperty(mTaskHost, "PrivateKeyRing").ToString.Length > 0 Then
                Me.DecryptionPrivateKeyFileCombobox.SelectedItem = SharedMethods.GetProperty(mTaskHost, "PrivateKeyRing").ToString
            End If

            If SharedMethods.GetProperty(mTaskHost, "Password") IsNot Nothing AndAlso _
                SharedMethods.GetProperty(mTaskHost, "Password").ToString.Length > 0 Then
                Me.DecryptionPasswordTextbox.Text = SharedMethods.GetProperty(mTaskHost, "Password").ToString
            End If

            If SharedMethods.GetProperty(mTaskHost, "VerifySignature") IsNot Nothing AndAlso _
                SharedMethods.GetProperty(mTaskHost, "VerifySignature").ToString.Length > 0 Then
                Me.DecryptionVerifySignatureCheckbox.Checked = Convert.ToBoolean(SharedMethods.GetProperty(mTaskHost, "VerifySignature"))
            End If

            If SharedMethods.GetProperty(mTaskHost, "OverwriteExistingFile") IsNot Nothing AndAlso _
                SharedMethods.GetProperty(mTaskHost, "OverwriteExistingFile").ToString.Length > 0 Then
                Me.DecryptionOverwriteDestinationFile.Checked = Convert.ToBoolean(SharedMethods.GetProperty(mTaskHost, "OverwriteExistingFile"))
            End If

            ' The public key ring properties are restored only when signature verification is on.
            ' With it off, those controls keep their defaults even if the properties are stored.
            ' This test must stay after the VerifySignature block, since it reads the checkbox
            ' that block sets.
            If Me.DecryptionVerifySignatureCheckbox.Checked Then
                If SharedMethods.GetProperty(mTaskHost, "PublicKeyRingIsVariable") IsNot Nothing AndAlso _
                    SharedMethods.GetProperty(mTaskHost, "PublicKeyRingIsVariable").ToString.Length > 0 Then
                    Me.DecryptionVerifySignatureIsVariable.Checked = Convert.ToBoolean(SharedMethods.GetProperty(mTaskHost, "PublicKeyRingIsVariable"))
                End If

                If SharedMethods.GetProperty(mTaskHost, "PublicKeyRing") IsNot Nothing AndAlso _
                    SharedMethods.GetProperty(mTaskHost, "PublicKeyRing").ToString.Length > 0 Then
                    Me.DecryptionVerifySignatureCombobox.SelectedItem = SharedMethods.GetProperty(mTaskHost, "PublicKeyRing").ToString
                End If
            End If


        End Sub

        ''' <summary>
        ''' Copies the encryption settings into the encryption panel, including which recipient keys
        ''' are checked in the key list.
        ''' </summary>
        Private Sub LoadEncryptionForm()
            If SharedMethods.GetProperty(mTaskHost, "SourceFileIsVariable") IsNot Nothing AndAlso _
           SharedMethods.GetProperty(mTaskHost, "SourceFileIsVariable").ToString.Length > 0 Then
                Me.EncryptionSourceStoredInVariableCheckbox.Checked = Convert.ToBoolean(SharedMethods.GetProperty(mTaskHost, "SourceFileIsVariable"))
            End If

            If SharedMethods.GetProperty(mTaskHost, "SourceFile") IsNot Nothing AndAlso _
                SharedMethods.GetProperty(mTaskHost, "SourceFile").ToString.Length > 0 Then
                Me.EncryptionSourceFileCombobox.SelectedItem = SharedMethods.GetProperty(mTaskHost, "SourceFile").ToString
            End If

            If SharedMethods.GetProperty(mTaskHost, "SourceFileIsSigned") IsNot Nothing AndAlso _
                SharedMethods.GetProperty(mTaskHost, "SourceFileIsSigned").ToString.Length > 0 Then
                Me.EncryptionSourceFileSignedCheckbox.Checked = Convert.ToBoolean(SharedMethods.GetProperty(mTaskHost, "SourceFileIsSigned"))
            End If

            If SharedMethods.GetProperty(mTaskHost, "DestinationFileIsVariable") IsNot Nothing AndAlso _
                SharedMethods.GetProperty(mTaskHost, "DestinationFileIsVariable").ToString.Length > 0 Then
                Me.EncryptionDestinationStoredInVariable.Checked = Convert.ToBoolean(SharedMethods.GetProperty(mTaskHost, "DestinationFileIsVariable"))
            End If

            If SharedMethods.GetProperty(mTaskHost, "DestinationFile") IsNot Nothing AndAlso _
                SharedMethods.GetProperty(mTaskHost, "DestinationFile").ToString.Length > 0 Then
                Me.EncryptionDestinationFileCombobox.SelectedItem = SharedMethods.GetProperty(mTaskHost, "DestinationFile").ToString
            End If

            If SharedMethods.GetProperty(mTaskHost, "OverwriteExistingFile") IsNot Nothing AndAlso _
                SharedMethods.GetProperty(mTaskHost, "OverwriteExistingFile").ToString.Length > 0 Then
                Me.EncryptionOverwriteDestination.Checked = Convert.ToBoolean(SharedMethods.GetProperty(mTaskHost, "OverwriteExistingFile"))
            End If

            If SharedMethods.GetProperty(mTaskHost, "OutputAsAscii") IsNot Nothing AndAlso _
                SharedMethods.GetProperty(mTaskHost, "OutputAsAscii").ToString.Length > 0 Then
                Me.EncryptionOutputAsAsciiCheckbox.Checked = Convert.ToBoolean(SharedMethods.GetProperty(mTaskHost, "OutputAsAscii"))
            End If

            If SharedMethods.GetProperty(mTaskHost, "RemoveSource") IsNot Nothing AndAlso _
                SharedMethods.GetProperty(mTaskHost, "RemoveSource").ToString.Length > 0 Then
                Me.EncryptionRemoveSourceFileCheckbox.Checked = Convert.ToBoolean(SharedMethods.GetProperty(mTaskHost, "RemoveSource"))
            End If

            If SharedMethods.GetProperty(mTaskHost, "UseOldFormat") IsNot Nothing AndAlso _
                SharedMethods.GetProperty(mTaskHost, "UseOldFormat").ToString.Length > 0 Then
                Me.EncryptionUseOldFormatCheckbox.Checked = Convert.ToBoolean(SharedMethods.GetProperty(mTaskHost, "UseOldFormat"))
            End If

            If SharedMethods.GetProperty(mTaskHost, "PublicKeyRingIsVariable") IsNot Nothing AndAlso _
                SharedMethods.GetProperty(mTaskHost, "PublicKeyRingIsVariable").ToString.Length > 0 Then
                Me.EncryptionPublicKeyStoredInVariable.Checked = Convert.ToBoolean(SharedMethods.GetProperty(mTaskHost, "PublicKeyRingIsVariable"))
            End If

            If SharedMethods.GetProperty(mTaskHost, "PublicKeyRing") IsNot Nothing AndAlso _
                SharedMethods.GetProperty(mTaskHost, "PublicKeyRing").ToString.Length > 0 Then
                Me.EncryptionPublicKeyFileCombobox.SelectedItem = SharedMethods.GetProperty(mTaskHost, "PublicKeyRing").ToString
            End If

            ' Here SelectedKeys is a semicolon-separated list of key ids. For example, "12;40"
            ' splits into "12" and "40", and each list item whose value text equals either one is
            ' checked. Ids with no matching item are ignored, and items already checked are never
            ' unchecked.
            If SharedMethods.GetProperty(mTaskHost, "SelectedKeys") IsNot Nothing AndAlso _
                SharedMethods.GetProperty(mTaskHost, "SelectedKeys").ToString.Length > 0 Then
                Dim tempArray() As String = SharedMethods.GetProperty(mTaskHost, "SelectedKeys").ToString.Split(";"c)
                For Each id As String In tempArray
                    For Each itm As DevExpress.XtraEditors.Controls.CheckedListBoxItem In Me.EncryptionKeyCheckedListbox.Items
                        ' Compares as text, so "012" would not match an item whose value is 12.
                        ' Each id is tested against every item, so a repeated id just checks the
                        ' same item again.
                        If itm.Value.ToString = id Then
                            itm.CheckState = CheckState.Checked
                        End If
                    Next
                Next

                ' Reapplies the public key ring selection after the keys are checked. This guard
                ' tests only for Nothing, so a stored empty string is assigned here as well.
                If SharedMethods.GetProperty(mTaskHost, "PublicKeyRing") IsNot Nothing Then
                    Me.EncryptionPublicKeyFileCombobox.SelectedItem = SharedMethods.GetProperty(mTaskHost, "PublicKeyRing").ToString
                End If
            End If

        End Sub

        ''' <summary>
        ''' Copies the verification settings into the verify panel, giving the shared property names
        ''' different roles. DestinationFile and DestinationFileIsVariable fill the signature file
        ''' picker. ResultsVariable selects from the Boolean variables the action handler lists.
        ''' </summary>
        Private Sub LoadVerifyForm()
            If SharedMethods.GetProperty(mTaskHost, "SourceFileIsVariable") IsNot Nothing AndAlso _
                       SharedMethods.GetProperty(mTaskHost, "SourceFileIsVariable").ToString.Length > 0 Then
                Me.VerifySourceFileIsVariable.Checked = Convert.ToBoolean(SharedMethods.GetProperty(mTaskHost, "SourceFileIsVariable"))
            End If

            If SharedMethods.GetProperty(mTaskHost, "SourceFile") IsNot Nothing AndAlso _
                SharedMethods.GetProperty(mTaskHost, "SourceFile").ToString.Length > 0 Then
                Me.VerifySourceFileCombobox.SelectedItem = SharedMethods.GetProperty(mTaskHost, "SourceFile").ToString
            End If

            If SharedMethods.GetProperty(mTaskHost, "DestinationFileIsVariable") IsNot Nothing AndAlso _
                SharedMethods.GetProperty(mTaskHost, "DestinationFileIsVariable").ToString.Length > 0 Then
                Me.VerifySignatureFileIsVariable.Checked = Convert.ToBoolean(SharedMethods.GetProperty(mTaskHost, "DestinationFileIsVariable"))
            End If

            If SharedMethods.GetProperty(mTaskHost, "DestinationFile") IsNot Nothing AndAlso _
                SharedMethods.GetProperty(mTaskHost, "DestinationFile").ToString.Length > 0 Then
                Me.VerifySignatureFileCombobox.SelectedItem = SharedMethods.GetProperty(mTaskHost, "DestinationFile").ToString
            End If

            If SharedMethods.GetProperty(mTaskHost, "PublicKeyRingIsVariable") IsNot Nothing AndAlso _
                SharedMethods.GetProperty(mTaskHost, "PublicKeyRingIsVariable").ToString.Length > 0 Then
                Me.VerifyPublicKeyRingIsVariable.Checked = Convert.ToBoolean(SharedMethods.GetProperty(mTaskHost, "PublicKeyRingIsVariable"))
            End If

            If SharedMethods.GetProperty(mTaskHost, "PublicKeyRing") IsNot Nothing AndAlso _
                SharedMethods.GetProperty(mTaskHost, "PublicKeyRing").ToString.Length > 0 Then
                Me.VerifyPublicKeyRingFileCombobox.SelectedItem = SharedMethods.GetProperty(mTaskHost, "PublicKeyRing").ToString
            End If

            If SharedMethods.GetProperty(mTaskHost, "ResultsVariable") IsNot Nothing AndAlso _
                SharedMethods.GetProperty(mTaskHost, "ResultsVariable").ToString.Length > 0 Then
                Me.VerifyResultsVariableCombobox.SelectedItem = SharedMethods.GetProperty(mTaskHost, "ResultsVariable").ToString
            End If
        End Sub

        ''' <summary>
        ''' Runs whenever the chosen action changes, including when LoadPackageProperties restores
        ''' it. For each picker of that action it reads the picker's IsVariable checkbox: checked
        ''' fills the combo with the task host's string variables, unchecked with the file
        ''' connection managers in mConnections. It then shows that action's panel and hides the
        ''' other three.
        ''' </summary>
        Private Sub ActionLookupEdit_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ActionLookupEdit.EditValueChanged
            ' When fired from LoadPackageProperties, this runs before the loader sets the
            ' IsVariable checkboxes, so the lists follow the checkboxes' state at that moment.
            ' Later toggles are not handled in this method.
            Select Case CType(Me.ActionLookupEdit.GetColumnValue(Me.ActionLookupEdit.Properties.Columns(0)), ZENMEFEN.TaskFactory.Enums.PGPTaskActionEnum)
                Case Enums.PGPTaskActionEnum.Encrypt_File
                    If EncryptionSourceStoredInVariableCheckbox.Checked Then
                        LoadStringVariablesIntoComboBox(Me.EncryptionSourceFileCombobox, String.Empty, mTaskHost.Variables)
                    Else
                        ' The final argument is False only for the destination pickers of
                        ' encryption, decryption and signature creation, and True for every other
                        ' picker.
                        LoadFileConnectionManagers(Me.EncryptionSourceFileCombobox, mConnections, String.Empty, True)
                    End If

                    If Me.EncryptionDestinationStoredInVariable.Checked Then
                        LoadStringVariablesIntoComboBox(Me.EncryptionDestinationFileCombobox, String.Empty, mTaskHost.Variables)
                    Else
                        LoadFileConnectionManagers(Me.EncryptionDestinationFileCombobox, mConnections, String.Empty, False)
                    End If

                    If Me.EncryptionPublicKeyStoredInVariable.Checked Then
                        LoadStringVariablesIntoComboBox(Me.EncryptionPublicKeyFileCombobox, String.Empty, mTaskHost.Variables)
                    Else
                        LoadFileConnectionManagers(Me.EncryptionPublicKeyFileCombobox, mConnections, String.Empty, True)
                    End If

                    ' Exactly one of the four panels is left visible. Every case sets all four, so
                    ' adding an action means updating the visibility lines in each case.
                    Me.EncryptionPanel.Visible = True
                    Me.CreateSignaturePanel.Visible = False
                    Me.DecryptionPanel.Visible = False
                    Me.VerifySignaturePanel.Visible = False

                Case Enums.PGPTaskActionEnum.Decrypt_File
                    If DecryptionSourceFileIsVariable.Checked Then
                        LoadStringVariablesIntoComboBox(Me.DecryptionSourceFileCombobox, String.Empty, mTaskHost.Variables)
                    Else
                        LoadFileConnectionManagers(Me.DecryptionSourceFileCombobox, mConnections, String.Empty, True)
                    End If

                    If DecryptionDestinationIsVariable.Checked Then
                        LoadStringVariablesIntoComboBox(Me.DecryptionDestinationFileCombobox, String.Empty, mTaskHost.Variables)
                    Else
                        LoadFileConnectionManagers(Me.DecryptionDestinationFileCombobox, mConnections, String.Empty, False)
                    End If

                    If DecryptionPrivateRingIsVariable.Checked Then
                        LoadStringVariablesIntoComboBox(Me.DecryptionPrivateKeyFileCombobox, String.Empty, mTaskHost.Variables)
                    Else
                        LoadFileConnectionManagers(Me.DecryptionPrivateKeyFileCombobox, mConnections, String.Empty, True)
                    End If

                    ' The verify-signature picker is filled on every switch to decryption, whether
                    ' or not DecryptionVerifySignatureCheckbox is checked.
                    If DecryptionVerifySignatureIsVariable.Checked Then
                        LoadStringVariablesIntoComboBox(Me.DecryptionVerifySignatureCombobox, String.Empty, mTaskHost.Variables)
                    Else
                        LoadFileConnectionManagers(Me.DecryptionVerifySignatureCombobox, mConnections, String.Empty, True)
                    End If

                    Me.EncryptionPanel.Visible = False
                    Me.CreateSignaturePanel.Visible = False
                    Me.DecryptionPanel.Visible = True
                    Me.VerifySignaturePanel.Visible = False

                ' Here the panels are switched before the pickers are filled, the reverse of the
                ' encryption and decryption cases. Each picker follows the same
                ' variable-or-connection rule.
                Case Enums.PGPTaskActionEnum.Create_Signature_File
                    Me.CreateSignaturePanel.Visible = True
                    Me.EncryptionPanel.Visible = False
                    Me.DecryptionPanel.Visible = False
                    Me.VerifySignaturePanel.Visible = False

                    If SignatureSourceFileIsVariable.Checked Then
                        LoadStringVariablesIntoComboBox(Me.SignatureSourceFileCombobox, String.Empty, mTaskHost.Variables)
                    Else
                        LoadFileConnectionManagers(Me.SignatureSourceFileCombobox, mConnections, String.Empty, True)
                    End If

                    If SignatureDestinationFileIsVariable.Checked Then
                        LoadStringVariablesIntoComboBox(Me.SignatureDestinationFileCombobox, String.Empty, mTaskHost.Variables)
                    Else
                        LoadFileConnectionManagers(Me.SignatureDestinationFileCombobox, mConnections, String.Empty, False)
                    End If

                    If SignaturePrivateKeyRingIsVariable.Checked Then
                        LoadStringVariablesIntoComboBox(Me.SignaturePrivateKeyFileCombobox, String.Empty, mTaskHost.Variables)
                    Else
                        LoadFileConnectionManagers(Me.SignaturePrivateKeyFileCombobox, mConnections, String.Empty, True)
                    End If

                Case Enums.PGPTaskActionEnum.Verify_File_Signature
                    Me.CreateSignaturePanel.Visible = False
                    Me.EncryptionPanel.Visible = False
                    Me.DecryptionPanel.Visible = False
                    Me.VerifySignaturePanel.Visible = True

                    If VerifySourceFileIsVariable.Checked Then
                        LoadStringVariablesIntoComboBox(Me.VerifySourceFileCombobox, String.Empty, mTaskHost.Variables)
                    Else
                        LoadFileConnectionManagers(Me.VerifySourceFileCombobox, mConnections, String.Empty, True)
                    End If

                    If VerifySignatureFileIsVariable.Checked Then
                        LoadStringVariablesIntoComboBox(Me.VerifySignatureFileCombobox, String.Empty, mTaskHost.Variables)
                    Else
                        ' Unlike the second picker of the other three actions, this one passes
                        ' True as the final argument.
                        LoadFileConnectionManagers(Me.VerifySignatureFileCombobox, mConnections, String.Empty, True)
                    End If

                    If VerifyPublicKeyRingIsVariable.Checked Then
                        LoadStringVariablesIntoComboBox(Me.VerifyPublicKeyRingFileCombobox, String.Empty, mTaskHost.Variables)
                    Else
                        LoadFileConnectionManagers(Me.VerifyPublicKeyRingFileCombobox, mConnections, String.Empty, True)
                    End If
                    ' The results picker has no IsVariable choice. LoadVariablesIntoComboBox with
                    ' TypeCode.Boolean lists only Boolean variables, and the list is refilled each
                    ' time verification is selected.
                    LoadVariablesIntoComboBox(Me.VerifyResultsVariableCombobox, String.Empty, mTaskHost.Variables, TypeCode.Boolean)

            End Select
        End Sub
#End Region
    End Class
End Namespace
