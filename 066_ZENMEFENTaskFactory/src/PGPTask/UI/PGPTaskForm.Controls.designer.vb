Namespace PGPTask.UI
Partial Class PGPTaskForm
    Inherits ZENMEFEN.TaskFactory.BaseForm

    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents EncryptionKeyCheckedListbox As DevExpress.XtraEditors.CheckedListBoxControl
    Friend WithEvents LabelControl5 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl7 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ActionLookupEdit As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents EncryptionPanel As DevExpress.XtraEditors.PanelControl
    Friend WithEvents LabelControl8 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DecryptionPanel As DevExpress.XtraEditors.PanelControl
    Friend WithEvents DecryptionPasswordTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents CreateSignaturePanel As DevExpress.XtraEditors.PanelControl
    Friend WithEvents EncryptionOverwriteDestination As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents LabelControl21 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents EncryptionOutputAsAsciiCheckbox As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents EncryptionSourceFileSignedCheckbox As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents SaveButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents CancelButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents EncryptionSourceStoredInVariableCheckbox As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents EncryptionSourceFileCombobox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents EncryptionDestinationFileCombobox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents EncryptionPublicKeyFileCombobox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents EncryptionDestinationStoredInVariable As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents EncryptionSourceFileLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GroupControl2 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents EncryptionDestinationFileLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GroupControl3 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents EncryptionPublicKeyFileLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents EncryptionPublicKeyStoredInVariable As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents GroupControl4 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents DecryptionSourceFileLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DecryptionSourceFileIsVariable As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents DecryptionSourceFileCombobox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents GroupControl5 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents DecryptionDestinationFileLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DecryptionDestinationIsVariable As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents DecryptionDestinationFileCombobox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents DecryptionOverwriteDestinationFile As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents GroupControl6 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents DecryptionPrivateRingFileLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DecryptionPrivateRingIsVariable As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents DecryptionPrivateKeyFileCombobox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GroupControl8 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents SignatureDestinationFileLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SignatureDestinationFileIsVariable As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents SignatureDestinationFileCombobox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents SignatureDestinationOverwriteFile As DevExpress.XtraEditors.CheckEdit
End Class
End Namespace
