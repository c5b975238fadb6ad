using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Runtime.InteropServices;
using GalaSoft.MvvmLight.Command;
using GarbeNix.Common.Helper;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Helper;

namespace GarbeNix.LegiTest.Core.Refactoring
{
    /// <summary>
    /// Provides a view model for the dialog that allows you to select <see cref="TreeItem" /> instances, based on a set of tree items that are passed as a parameter.
    /// </summary>
    [ComVisible(false)]
    public class TreeItemSelectorDialogViewModel : MessengerViewModel
    {
        private const String SelectedItemPropertyName = "SelectedItem";

        private TreeItem _selectedItem;
        private Boolean? _dialogResult;
        private Func<TreeItem, Boolean> _itemSelectionValidator;

        /// <summary>
        /// Gets the root items.
        /// </summary>
        /// <value>The root items.</value>
        public IList<TreeItem> RootItems { get; private set; }

        /// <summary>
        /// Gets the prompt.
        /// </summary>
        /// <value>The prompt.</value>
        public String Prompt { get; private set; }

        /// <summary>
        /// Gets the title.
        /// </summary>
        /// <value>The title.</value>
        public String Title { get; private set; }

        /// <summary>
        /// Gets a value indicating whether this instance is using check boxes and container checkboxes will be shown.
        /// </summary>
        /// <value><c>true</c> if using check boxes; otherwise, <c>false</c>.</value>
        public Boolean UsingCheckBoxes { get; private set; }

        /// <summary>
        /// Gets a value indicating whether this instance should use status icons.
        /// </summary>
        /// <value><c>true</c> if this instance is using status icons; otherwise, <c>false</c>.</value>
        public Boolean UsingStatusIcons { get; private set; }

        /// <summary>
        /// Gets or sets the selected item.
        /// </summary>
        /// <value>The selected item.</value>
        public TreeItem SelectedItem
        {
            get { return _selectedItem; }
            set
            {
                if (ReferenceEquals(_selectedItem, value))
                {
                    return;
                }

                _selectedItem = value;
                RaisePropertyChanged(SelectedItemPropertyName);
            }
        }

        /// <summary>
        /// Walks the whole tree through Children, at every depth. Items that are not selectable
        /// keep their current check state.
        /// </summary>
        private void SelectAll()
        {
            RootItems.SelectMany(x => x.Flatten(i => i.Children))
                .Where(x => x.IsSelectable)
                .Each(x => { x.IsChecked = true; });
        }

        /// <summary>
        /// Uses the same traversal as SelectAll, so non-selectable items are left untouched here as
        /// well.
        /// </summary>
        private void DeselectAll()
        {
            RootItems.SelectMany(x => x.Flatten(i => i.Children))
                .Where(x => x.IsSelectable)
                .Each(x => { x.IsChecked = false; });
        }

        private Boolean OkValid()
        {
            if (UsingCheckBoxes)
            {
                // In check-box mode, any checked item anywhere in the tree enables OK, including
                // non-selectable ones. SelectedItem and the validator are ignored in this mode.
                return RootItems.SelectMany(x => x.Flatten(i => i.Children)).Any(x => x.IsChecked);
            }
            // In single-selection mode, OK needs a selected item that the validator accepts.
            return SelectedItem != null && _itemSelectionValidator(SelectedItem);
        }

        /// <summary>
        /// Gets or sets the validator to determine if a selection can be made.
        /// </summary>
        /// <value>The item selection validator.</value>
        /// <exception cref="ArgumentNullException">value</exception>
        public Func<TreeItem, Boolean> ItemSelectionValidator
        {
            get { return _itemSelectionValidator; }
            set
            {
                if (value == null)
                {
                    throw new ArgumentNullException("value");
                }

                _itemSelectionValidator = value;
            }
        }

        /// <summary>
        /// Gets the OK command.
        /// </summary>
        /// <value>The OK command.</value>
        public RelayCommand OkCommand { get; private set; }

        /// <summary>
        /// Gets the cancel command.
        /// </summary>
        /// <value>The cancel command.</value>
        public RelayCommand CancelCommand { get; private set; }

        /// <summary>
        /// Gets the select all command.
        /// </summary>
        /// <value>The select all command.</value>
        public RelayCommand SelectAllCommand { get; private set; }

        /// <summary>
        /// Gets the deselect all command.
        /// </summary>
        /// <value>The deselect all command.</value>
        public RelayCommand DeselectAllCommand { get; private set; }

        /// <summary>
        /// Gets a value indicating whether the select all and deselect all operation can be done.
        /// </summary>
        /// <value><c>true</c> if this instance can select all; otherwise, <c>false</c>.</value>
        public Boolean CanSelectAll { get; private set; }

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
        /// Initializes a new instance of the <see cref="TreeItemSelectorDialogViewModel" /> class.
        /// </summary>
        /// <param name="token">The token.</param>
        /// <param name="dispatcher">The dispatcher.</param>
        /// <param name="dialogProvider">The extended dialog provider.</param>
        /// <param name="items">The items.</param>
        /// <param name="title">The title of the dialog window.</param>
        /// <param name="prompt">The prompt to show at the top of the dialog window.</param>
        /// <param name="usingCheckBoxes">
        /// if set to <c>true</c> a group header checkbox will be shown and the dialog will allow for multiple selections. This check
        /// box will be tristate and will show the 3rd state when some items in that and all of it's children folders are selected.
        /// </param>
        /// <param name="usingStatusIcons">
        /// if set to <c>true</c> the model will show status icons. (An empty circle to show disconnected and one with a green check
        /// mark inside to show connected)
        /// </param>
        /// <exception cref="ArgumentNullException">
        /// <paramref name="items" /> is <see langword="null" />.
        /// <para>- or -</para>
        /// <paramref name="title" /> is <see langword="null" /> or consists of only whitespace.
        /// <para>- or -</para>
        /// <paramref name="prompt" /> is <see langword="null" /> or consists of only whitespace.
        /// </exception>
        public TreeItemSelectorDialogViewModel(Guid token, IDispatcher dispatcher, IExtendedDialogProvider dialogProvider,
            IList<TreeItem> items, String title, String prompt, Boolean usingCheckBoxes, Boolean usingStatusIcons)
            : base(token, dispatcher, dialogProvider)
        {
            if (items == null)
            {
                throw new ArgumentNullException("items");
            }
            if (String.IsNullOrWhiteSpace(title))
            {
                throw new ArgumentNullException("title");
            }
            if (String.IsNullOrWhiteSpace(prompt))
            {
                throw new ArgumentNullException("prompt");
            }

            // The caller's list is kept by reference, so Select All and Deselect All change the
            // caller's items directly.
            RootItems = items;
            Title = title;
            Prompt = String.IsNullOrEmpty(prompt) ? null : prompt;
            UsingCheckBoxes = usingCheckBoxes;
            UsingStatusIcons = usingStatusIcons;
            OkCommand = new RelayCommand(OK, OkValid);
            CancelCommand = new RelayCommand(Cancel);
            SelectAllCommand = new RelayCommand(SelectAll);
            DeselectAllCommand = new RelayCommand(DeselectAll);
            // Accepts every item until a caller supplies a stricter validator.
            _itemSelectionValidator = _ => true;

            // Fixed at construction. Select All and Deselect All make sense only when check boxes
            // are shown.
            CanSelectAll = UsingCheckBoxes;
        }

        private void Cancel()
        {
            DialogResult = false;
        }

        private void OK()
        {
            DialogResult = true;
        }
    }
}
