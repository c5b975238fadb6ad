using System.Diagnostics.CodeAnalysis;
using System.Windows;
using System.Windows.Controls;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Assets;
using GarbeNix.UI.Dialog;

namespace GarbeNix.LegiTest.Core.AssetGatherers
{
    /// <summary>
    /// Interaction logic for BulkInsertAssetEditor.xaml
    /// </summary>
    public partial class BulkInsertAssetEditor : AssetEditor<BulkInsertAsset>
    {
        /// <summary>
        /// Creates a new BulkInsertAssetEditor and initializes its owning Suite.
        /// </summary>
        /// <param name="owningSuite"></param>
        public BulkInsertAssetEditor(ITestSuite owningSuite) : base(owningSuite)
        {
            InitializeComponent();
        }

        void OnTextChanged(object sender, TextChangedEventArgs e)
        {
            // Ignores text changes made while the boxes are filled during initialization or asset
            // loading, when Asset or Suite may still be null.
            if (Asset != null && Suite != null)
                RaiseCommitRequired();
        }

        /// <summary>
        /// Commits the current edits to the <see cref="AssetEditor{T}.Asset"/>.
        /// Called by the public implementation of <see cref="AssetEditor.CommitEdit()"/>.
        /// </summary>
        protected override void CommitTypedAsset()
        {
            // All three fields are copied verbatim; the separator is not checked for length or
            // emptiness.
            Asset.TableName = TableTextBox.Text;
            Asset.FileName = FilenameTextBox.Text;
            Asset.FieldSeparator = FieldSeparatorTextBox.Text;
        }

        /// <summary>
        /// Sets the editor for a new bulk insert asset.
        /// </summary>
        /// <param name="asset">The bulk insert asset</param>
        protected override void SetTypedAsset(BulkInsertAsset asset)
        {
            // A null asset empties all three boxes so nothing leaks from the previously edited
            // asset.
            TableTextBox.Text = asset != null ? asset.TableName : string.Empty;
            FilenameTextBox.Text = asset != null ? asset.FileName : string.Empty;
            FieldSeparatorTextBox.Text = asset != null ? asset.FieldSeparator : string.Empty;
        }

        void BrowseForFile(object sender, RoutedEventArgs e)
        {
            string filename;
            if (FileHandler.GetOpenFileName(out filename, "*", "All files (*)|*", "Select source file", null, null))
            {
                // The TextChanged handler on this box raises the commit request.
                FilenameTextBox.Text = filename;
            }
        }
    }
}
