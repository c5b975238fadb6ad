/*
 * Edits a backup-or-restore asset through a database text box, a file name text box and a
 * backup/restore radio pair. SetTypedAsset loads the asset into the controls. Text edits and radio
 * checks raise a commit request once both an asset and a suite are set. CommitTypedAsset copies
 * the control values back onto the asset. Leaving the file name box appends a suffix when backup
 * is chosen.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Windows;
using System.Windows.Controls;

using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Assets;
using GarbeNix.LegiTest.Core.Properties;

namespace GarbeNix.LegiTest.Core.AssetGatherers
{
    /// <summary>
    /// Interaction logic for BackupRestoreAssetEditor.xaml
    /// </summary>
    public partial class BackupRestoreAssetEditor
    {
        public BackupRestoreAssetEditor(ITestSuite owningSuite) :
            base(owningSuite)
        {
            InitializeComponent();
        }

        #region Event handlers

        /// <summary>
        /// Raises a commit request only when both an asset and an owning suite are present;
        /// otherwise the edit is not reported.
        /// </summary>
        private void OnTextChanged(object sender, TextChangedEventArgs e)
        {
// ReSharper disable RedundantCheckBeforeAssignment
            if ((Asset != null) && (Suite != null))
// ReSharper restore RedundantCheckBeforeAssignment
            {
                RaiseCommitRequired();
            }
        }

        #endregion

        #region AssetEditor

        protected override void CommitTypedAsset()
        {
            Asset.DatabaseName = DatabaseTextBox.Text;
            Asset.FileName = FilenameTextBox.Text;
            // IsChecked is a nullable bool, so an indeterminate (null) state is stored as restore
            // rather than backup.
            Asset.IsBackup = BackupRadioButton.IsChecked.HasValue &&
                BackupRadioButton.IsChecked.Value;
        }

        protected override void SetTypedAsset(BackupRestoreAsset asset)
        {
            // A null asset clears both text boxes and selects backup; otherwise exactly one radio
            // button follows IsBackup.
            DatabaseTextBox.Text = (asset != null) ? asset.DatabaseName : string.Empty;
            FilenameTextBox.Text = (asset != null) ? asset.FileName : string.Empty;

            // Defaults
            BackupRadioButton.IsChecked = (asset == null) || asset.IsBackup;
            RestoreRadioButton.IsChecked = (asset != null) && (!asset.IsBackup);
        }

        #endregion

        /// <summary>
        /// Radio checks are reported under the same asset-and-suite condition as text edits.
        /// </summary>
        private void ToggleButtonChecked(object sender, RoutedEventArgs e)
        {
// ReSharper disable RedundantCheckBeforeAssignment
            if ((Asset != null) && (Suite != null))
// ReSharper restore RedundantCheckBeforeAssignment
            {
                RaiseCommitRequired();
            }
        }

        [SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly", MessageId = "bak", Justification = "Reviewed.")]
        private void FilenameTextBoxLostFocus(object sender, RoutedEventArgs e)
        {
            // add .bak if required
            if (BackupRadioButton.IsChecked.HasValue)
            {
                // The suffix test ignores case, so a name that already ends with the suffix in any
                // casing keeps a single copy. Nothing is appended when restore is selected or the
                // radio state is null.
                if (BackupRadioButton.IsChecked.Value &&
                    (!FilenameTextBox.Text.EndsWith(Strings.BackupRestoreAssetEditor_FilenameTextBoxLostFocus__bak, StringComparison.OrdinalIgnoreCase)))
                {
                    FilenameTextBox.Text = FilenameTextBox.Text + Strings.BackupRestoreAssetEditor_FilenameTextBoxLostFocus__bak;
                }
            }
        }
    }
}
