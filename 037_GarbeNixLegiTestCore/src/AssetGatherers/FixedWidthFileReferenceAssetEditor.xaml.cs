#region Namespace Imports
using System;
using System.Diagnostics.CodeAnalysis;
using GarbeNix.Common.FileHandling;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Assets;
using GarbeNix.UI.VisualStudioExtensibility.Helper;
using GarbeNix.LegiTest.Core.Properties;
using System.Windows;
using GarbeNix.LegiTest.Core.Composition;
using System.Windows.Input;
using GarbeNix.UI.Helper;
using Telerik.Windows.Controls;



#endregion

namespace GarbeNix.LegiTest.Core.AssetGatherers
{
    /// <summary>
    /// Interaction logic for FixedWidthFileReferenceAssetEditor.xaml
    /// </summary>
    [SuppressMessage("Microsoft.Maintainability", "CA1501:AvoidExcessiveInheritance", Justification = "Is necessary for implementation.")]
    public partial class FixedWidthFileReferenceAssetEditor
    {
        #region Fields
        
        /// <summary>
        /// This field is kept so the CommitRequired subscription can be removed when another asset
        /// is set.
        /// </summary>
        private FixedWidthFileReferenceAssetEditorViewModel _viewModel;

        #endregion

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="FixedWidthFileReferenceAssetEditor"/> class.
        /// </summary>
        /// <param name="owningSuite">The parent suite.</param>
        public FixedWidthFileReferenceAssetEditor(ITestSuite owningSuite)
            : base(owningSuite)
        {
            InitializeComponent();
        }

        #endregion

        #region Overrides of AssetEditor<FixedWidthFileReferenceAsset>

        /// <summary>
        /// Commits the current edits against the existing asset
        /// </summary>
        protected override void CommitTypedAsset()
        {
        }

        /// <summary>
        /// When implemented in a derived class, sets the asset to be edited
        /// </summary>
        /// <param name="asset">The asset to edit.</param>
        protected override void SetTypedAsset(FixedWidthFileReferenceAsset asset)
        {
            // Detaching from the old view model stops it from raising commits after it has been
            // replaced.
            if (_viewModel != null)
            {
                _viewModel.CommitRequired -= OnCommitRequired;
            }

            // A new view model with a fresh id is created for each asset and assigned to
            // DataContext and the field together, so bindings and event handling target the same
            // object.
            DataContext = _viewModel = new FixedWidthFileReferenceAssetEditorViewModel(Guid.NewGuid(),
                                                                    new DispatcherWrapper(Dispatcher),
                                                                    VsDialogProviderFactory.CreateDialogProvider(this,
                                                                                                                 Strings.DelimitedFileReferenceAssetEditor_SetTypedAsset_Delimited_File_Reference_Asset_Editor),
                                                                    asset);

            // Commit requests are forwarded to the base editor, which is why CommitTypedAsset has
            // no body.
            _viewModel.CommitRequired += OnCommitRequired;

        }

        private void OnCommitRequired(object sender, EventArgs eventArgs)
        {
            RaiseCommitRequired();
        }

        #endregion

        /// <summary>
        /// Processes the Enter key in the numeric up/down box.
        /// </summary>
        /// <param name="sender">Sender of the event.</param>
        /// <param name="e">A <see cref="KeyEventArgs"/> instance that describes the key event.</param>
        /// <remarks>This method takes care of the case when the user hits enter; when this happens, 
        /// it drives a request to move focus to the next element.  
        /// If the current element doesn't move on to the next element (or to itself), then this code
        /// will add a column so as to ensure that the enter key has some action.</remarks>
        private void NumericUpDownOnKeyDown(object sender, KeyEventArgs e)
        {
            // Only the Return key is handled. Every other key goes through to the numeric box
            // unchanged.
            if (e.Key != Key.Return && e.Key != Key.Return)
            {
                return;
            }

            var element = Keyboard.FocusedElement as FrameworkElement;
            // The focused element's DataContext identifies which column row the Enter key was
            // pressed in. It is null when focus is outside a column row.
            var column = element?.DataContext as FlatFileColumn;

            // For any column except the last, Enter moves focus forward instead of adding a
            // column. With a column list of 3 entries, rows at index 0 and 1 move focus.
            if (column != null && _viewModel.Columns.IndexOf(column) < (_viewModel.Columns.Count - 1))
            {
                var request = new TraversalRequest(FocusNavigationDirection.Next);
                element.MoveFocus(request);
                return;
            }
            
            // This is reached on the last column, or when focus is not on a column row, so Enter
            // always does something: it appends a new column.
            _viewModel.AddColumn();
        }
    }
}
