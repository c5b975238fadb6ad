using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Runtime.InteropServices;
using System.Threading.Tasks;
using GalaSoft.MvvmLight.Command;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Helper;

namespace GarbeNix.LegiTest.Core.Refactoring
{
    /// <summary>
    /// Provides a view model for the dialog used to select connections.
    /// </summary>
    [ComVisible(false)]
    public class ConnectionSelectorDialogViewModel : MessengerViewModel
    {
        /// <summary>
        /// Invoked on a thread-pool task every time LoadConnectionExtractTree runs, never on the
        /// caller's thread.
        /// </summary>
        private readonly Func<TreeItem[]> _treeItemFactory;
        private const String SelectedItemPropertyName = "SelectedItem";

        private TreeItem _selectedItem;
        private Boolean _isLoading;
        private Collection<TreeItem> _treeItems;
        private Func<TreeItem, Boolean> _itemSelectionValidator;
        private Boolean? _dialogResult;

        /// <summary>
        /// Initializes a new instance of the <see cref="ConnectionSelectorDialogViewModel" /> class.
        /// </summary>
        /// <param name="token">The token.</param>
        /// <param name="dispatcher">The dispatcher.</param>
        /// <param name="dialogProvider">The extended dialog provider.</param>
        /// <param name="treeItemFactory">The tree item factory.</param>
        /// <param name="title">The title of the dialog window.</param>
        /// <param name="prompt">The prompt to show at the top of the dialog window.</param>
        /// <exception cref="ArgumentNullException">
        /// <paramref name="treeItemFactory" /> is <see langword="null" />.
        /// <para>- or -</para>
        /// <paramref name="title" /> is <see langword="null" /> or consists of only whitespace.
        /// <para>- or -</para>
        /// <paramref name="prompt" /> is <see langword="null" /> or consists of only whitespace.
        /// </exception>
        public ConnectionSelectorDialogViewModel(Guid token, IDispatcher dispatcher, IExtendedDialogProvider dialogProvider, Func<TreeItem[]> treeItemFactory,
            String title, String prompt)
            : base(token, dispatcher, dialogProvider)
        {
            // All three checks run before any state is set, so a rejected call leaves no partly
            // built instance.
            if (treeItemFactory == null)
            {
                throw new ArgumentNullException("treeItemFactory");
            }
            if (String.IsNullOrWhiteSpace(title))
            {
                throw new ArgumentNullException("title");
            }
            if (String.IsNullOrWhiteSpace(prompt))
            {
                throw new ArgumentNullException("prompt");
            }

            _treeItemFactory = treeItemFactory;
            Title = title;
            Prompt = String.IsNullOrEmpty(prompt) ? null : prompt;
            // By default OK is enabled only for selectable items that wrap an IConnection. Callers
            // can widen or narrow this through ItemSelectionValidator.
            _itemSelectionValidator = x => x.IsSelectable && x.Item is IConnection;
            // OkValid is the CanExecute callback, so the OK button stays disabled until a valid
            // item is selected.
            OkCommand = new RelayCommand(OK, OkValid);
            CancelCommand = new RelayCommand(Cancel);
        }

        /// <summary>
        /// Gets or sets the selected tree item.
        /// </summary>
        /// <value>The selected tree item.</value>
        public TreeItem SelectedItem
        {
            get { return _selectedItem; }
            set
            {
                // Uses reference equality, so assigning the same instance again raises no change
                // notification.
                if (ReferenceEquals(_selectedItem, value))
                {
                    return;
                }

                _selectedItem = value;
                RaisePropertyChanged(SelectedItemPropertyName);
            }
        }

        private Boolean OkValid()
        {
            // The null check comes first, so the validator is never called with null.
            return SelectedItem != null && _itemSelectionValidator(SelectedItem);
        }

        /// <summary>
        /// Gets or sets a value indicating whether this instance is loading.
        /// </summary>
        /// <value><c>true</c> if this instance is loading; otherwise, <c>false</c>.</value>
        public Boolean IsLoading
        {
            get { return _isLoading; }
            set
            {
                if (_isLoading == value)
                {
                    return;
                }

                _isLoading = value;
                RaisePropertyChanged("IsLoading");
            }
        }

        /// <summary>
        /// Gets the title.
        /// </summary>
        /// <value>The title.</value>
        public String Title { get; private set; }

        /// <summary>
        /// Gets the prompt.
        /// </summary>
        /// <value>The prompt.</value>
        public String Prompt { get; private set; }

        /// <summary>
        /// Gets the tree items.
        /// </summary>
        /// <value>The root items.</value>
        public Collection<TreeItem> TreeItems
        {
            get { return _treeItems; }
            private set
            {
                if (ReferenceEquals(_treeItems, value))
                {
                    return;
                }

                _treeItems = value;
                RaisePropertyChanged("TreeItems");
            }
        }

        /// <summary>
        /// Gets or sets the item selection validator.
        /// </summary>
        /// <value>The callback invoked to determine if the <see cref="SelectedItem" /> property should be set to a certain selection.</value>
        /// <exception cref="System.ArgumentNullException">value</exception>
        public Func<TreeItem, Boolean> ItemSelectionValidator
        {
            get { return _itemSelectionValidator; }
            set
            {
                // Null is rejected here so OkValid can always call the validator without a guard.
                if (value == null)
                {
                    throw new ArgumentNullException("value");
                }

                _itemSelectionValidator = value;
            }
        }

        /// <summary>
        /// Gets the command for the OK button.
        /// </summary>
        /// <value>The OK command.</value>
        public RelayCommand OkCommand { get; private set; }

        /// <summary>
        /// Gets the command for the Cancel button.
        /// </summary>
        /// <value>The cancel command.</value>
        public RelayCommand CancelCommand { get; private set; }

        /// <summary>
        /// Gets the dialog result.
        /// </summary>
        /// <value>The dialog result.</value>
        [Localizable(false)]
        public Boolean? DialogResult
        {
            get { return _dialogResult; }
            private set
            {
                if (_dialogResult == value)
                {
                    return;
                }

                _dialogResult = value;
                RaisePropertyChanged("DialogResult");
            }
        }

        /// <summary>
        /// Loads the connection extract, asynchronously.
        /// </summary>
        public void LoadConnectionExtractTree()
        {
            if (_treeItemFactory == null)
            {
                IsLoading = false;
                return;
            }
            // The factory runs off the UI thread. The continuation has no options, so it runs
            // whether the task completes or faults, and IsLoading is always cleared. If the
            // factory throws, TreeItems keeps its previous value.
            Task.Factory.StartNew(() =>
            {
                // Set inside the task, so it turns true only once the background work has actually
                // started.
                IsLoading = true;
                TreeItem[] items = _treeItemFactory();
                // Replaces the whole collection, which raises one TreeItems change instead of a
                // notification per item.
                TreeItems = new Collection<TreeItem>(items);
            }).ContinueWith(x => { IsLoading = false; });
        }

        private void Cancel()
        {
            // The view binds to DialogResult, so this change is what closes the dialog as
            // cancelled.
            DialogResult = false;
        }

        private void OK()
        {
            // Reached only when OkValid allowed the command, so a valid item is selected at this
            // point.
            DialogResult = true;
        }
    }
}
