using System;
using System.Diagnostics.CodeAnalysis;
using System.Windows;
using System.Windows.Controls;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Assets;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.VisualStudioExtensibility.Helper;

namespace GarbeNix.LegiTest.Core.AssetGatherers
{
    /// <summary>
    /// Interaction logic for DirectoryReferenceAssetEditor.xaml
    /// </summary>
    public partial class DirectoryReferenceAssetEditor : AssetEditor<DirectoryReferenceAsset>
    {
        readonly IExtendedDialogProvider _folderDialog;

        /// <summary>
        /// Creates a new DirectoryReferenceAssetEditor and initializes its owning Suite.
        /// </summary>
        /// <param name="owningSuite"></param>
        public DirectoryReferenceAssetEditor(ITestSuite owningSuite)
            : base(owningSuite)
        {
            InitializeComponent();
            // Created once per editor and reused by SelectFolder through DialogProvider, so every
            // folder prompt uses the same owner and caption.
            _folderDialog = VsDialogProviderFactory.CreateDialogProvider(this, "Directory Reference Asset");
        }

        /// <summary>
        /// Gets the <see cref="IExtendedDialogProvider"/> instance used by this editor.
        /// </summary>
        public IExtendedDialogProvider DialogProvider
        {
            get { return _folderDialog; }
        }

        [SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode", Justification = "Is Xaml event handler.")]
        void OnTextChanged(object sender, EventArgs e)
        {
            // TextChanged can fire while InitializeComponent or SetTypedAsset fills the box,
            // before an asset or suite is present; those loads must not raise a commit request.
            if (Asset != null && Suite != null)
                RaiseCommitRequired();
        }

        /// <summary>
        /// Commits the current edits to the <see cref="Asset"/>.
        /// Called by the public implementation of <see cref="AssetEditor.CommitEdit()"/>.
        /// </summary>
        protected override void CommitTypedAsset()
        {
            // Stores the text exactly as typed; an empty box yields an empty path, not null.
            Asset.DirectoryPath = PathTextBox.Text;
        }

        /// <summary>
        /// Sets the editor for a new directory reference asset.
        /// </summary>
        /// <param name="asset">The directory reference asset</param>
        protected override void SetTypedAsset(DirectoryReferenceAsset asset)
        {
            // A null asset clears the box rather than keeping the previous asset's path.
            PathTextBox.Text = asset != null ? asset.DirectoryPath : String.Empty;
        }

        [SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode", Justification = "Is Xaml event handler.")]
        void SelectFolder(object sender, RoutedEventArgs e)
        {
            string directoryPath;
            if (DialogProvider.GetFolder(out directoryPath, "referenced folder", String.Empty))
            {
                // Setting the text fires OnTextChanged, which raises the commit request, so a
                // cancelled dialog leaves the asset unchanged.
                PathTextBox.Text = directoryPath;
            }
        }
    }
}
