/*
 * Edits a text file asset's content in a single text box. SetTypedAsset loads the content, or an
 * empty string for a null asset. Text changes raise a commit request once an asset and suite
 * exist, and CommitTypedAsset writes the box back to FileContent.
 */
using System.Diagnostics.CodeAnalysis;
using System.Windows;
using System.Windows.Controls;

using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Assets;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.UI.VisualStudioExtensibility.Helper;

namespace GarbeNix.LegiTest.Core.AssetGatherers
{
    /// <summary>
    /// Interaction logic for TextFileAssetEditor.xaml
    /// </summary>
    public partial class TextFileAssetEditor
    {
        public TextFileAssetEditor(ITestSuite owningSuite) :
            base(owningSuite)
        {
            InitializeComponent();
        }

        #region Event handlers

        private void OnTextChanged(object sender, TextChangedEventArgs e)
        {
            if ((Asset != null) && (Suite != null))
            {
                RaiseCommitRequired();
            }
        }

        #endregion

        #region AssetEditor

        protected override void CommitTypedAsset()
        {
            Asset.FileContent = FileContentTextBox.Text;
        }

        protected override void SetTypedAsset(TextFileAsset asset)
        {
            FileContentTextBox.Text = (asset != null) ? asset.FileContent : string.Empty;
        }

        /// <summary>
        /// Opens a larger string editor dialog seeded with the current box text.
        /// </summary>
        private void OnPopOutClick(object sender, RoutedEventArgs e)
        {
            var editor = new StringEditorDialog("Edit file content", FileContentTextBox.Text);
            WindowHelper.ShowVsDialog(editor);
            // The dialog's Value after it closes replaces the box text; if that text differs,
            // TextChanged fires and leads to the usual commit request.
            FileContentTextBox.Text = editor.Value;
        }

        #endregion
    }
}
