/*
 * Backs an editor for the property access list of a PropertiesAction: the user picks a package
 * resource, browses its SsisItem tree, chooses a property and enters either a value to set or a
 * resource key to get into. SetElement loads packages, existing items and the structure tree. Add
 * and Edit switch Page to the AddEdit form, Ok validates the form and writes an item into
 * AccessItems, and Cancel returns Home. After each change, SynchronizeAccessItems copies
 * AccessItems back into the element and CommitRequired fires. Refresh reloads package metadata on
 * a worker thread and rebuilds every collection on the dispatcher.
 */
using System;
using System.Collections.ObjectModel;
using System.Globalization;
using System.Linq;
using System.Threading.Tasks;
using GalaSoft.MvvmLight.Command;
using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Properties;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Helper;

namespace GarbeNix.LegiTest.Ssis
{
    public class PropertyAccessEditorViewModel : MessengerViewModel
    {
        /// <summary>
        /// Fixed at construction: true means the text is a value checked against the property's
        /// type, false means it is a resource key that must not be blank; it also picks the two
        /// label strings.
        /// </summary>
        private readonly bool _inSetPropertyMode;
        /// <summary>
        /// Null until SetElement is called; while null, loading, syncing, revalidation and refresh
        /// do nothing.
        /// </summary>
        private PropertiesAction _element;
        /// <summary>
        /// Null when the form was opened by Add; set by Edit to the item being edited, so that Ok
        /// removes it before adding the rebuilt entry.
        /// </summary>
        private PropertyAccessItem _editableAccessItem;

        #region Bindings

        #region Commands

        public RelayCommand AddCommand { get; private set; }
        public RelayCommand EditCommand { get; private set; }
        public RelayCommand DeleteCommand { get; private set; }
        public RelayCommand OkCommand { get; private set; }
        public RelayCommand CancelCommand { get; private set; }
        public RelayCommand RefreshCommand { get; private set; }

        #endregion

        #region ForSelectorList

        public ObservableCollection<ITestResource> SelectablePackages { get; private set; }
        public ObservableCollection<SsisItem> RootItems { get; private set; }
        public ObservableCollection<PropertyAccessItem> AccessItems { get; private set; }

        #endregion

        #region Backing & Fields

        /// <summary>
        /// Asks the element to recheck its access items; without an element this does nothing.
        /// </summary>
        private void RevalidateAccessItems()
        {
            if (_element != null)
            {
                _element.RevalidateAccessItems();
            }
        }

        private const string PagePropertyName = "Page";

        private PropertyAccessEditorPage _page;

        /// <summary>
        /// Sets and gets the Page property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public PropertyAccessEditorPage Page
        {
            get
            {
                return _page;
            }

            set
            {
                if (_page == value)
                {
                    return;
                }

                _page = value;
                RaisePropertyChanged(PagePropertyName);
            }
        }

        private const string ValueOrResourceKeyPropertyName = "ValueOrResourceKey";

        private string _valueOrResourceKey;

        /// <summary>
        /// Sets and gets the ValueOrResourceKey property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public string ValueOrResourceKey
        {
            get
            {
                return _valueOrResourceKey;
            }

            set
            {
                if (_valueOrResourceKey == value)
                {
                    return;
                }

                _valueOrResourceKey = value;
                RaisePropertyChanged(ValueOrResourceKeyPropertyName);
                // In get mode OkCommand's CanExecute depends on this text, so the button state
                // must be re-queried on each change.
                OkCommand.RaiseCanExecuteChanged();
            }
        }

        private const string SelectedAccessItemPropertyName = "SelectedAccessItem";

        private PropertyAccessItem _selectedAccessItem;

        /// <summary>
        /// Sets and gets the SelectedAccessItem property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public PropertyAccessItem SelectedAccessItem
        {
            get
            {
                return _selectedAccessItem;
            }

            set
            {
                if (_selectedAccessItem == value)
                {
                    return;
                }

                _selectedAccessItem = value;
                RaisePropertyChanged(SelectedAccessItemPropertyName);
                // Edit and Delete are enabled only while a list item is selected.
                EditCommand.RaiseCanExecuteChanged();
                DeleteCommand.RaiseCanExecuteChanged();
            }
        }

        private const string SelectedPackagePropertyName = "SelectedPackage";

        private ITestResource _selectedPackage;

        /// <summary>
        /// Sets and gets the SelectedPackage property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public ITestResource SelectedPackage
        {
            get
            {
                return _selectedPackage;
            }

            set
            {
                if (_selectedPackage == value)
                {
                    return;
                }

                _selectedPackage = value;
                RaisePropertyChanged(SelectedPackagePropertyName);

                // The tree is cleared before the element is read, so it shows the structure for
                // the new PackageHolderKey; a null selection leaves the key unchanged and re-reads
                // the structure for the old key.
                RootItems.Clear();

                if (_element != null)
                {
                    if (_selectedPackage != null)
                    {
                        _element.PackageHolderKey = _selectedPackage.ResourceKey;
                    }

                    var structure = _element.Structure;

                    if (structure != null)
                    {
                        RootItems.Add(structure);
                    }
                }

                // Add is enabled only when a package is selected, and revalidation marks items
                // against the new package.
                AddCommand.RaiseCanExecuteChanged();
                RevalidateAccessItems();
                // Fires on every real change, including the assignment made while loading an
                // element.
                CommitRequired.Raise(this);
            }
        }

        private const string SelectedTreeItemPropertyName = "SelectedTreeItem";

        private SsisItem _selectedTreeItem;

        /// <summary>
        /// Sets and gets the SelectedTreeItem property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public SsisItem SelectedTreeItem
        {
            get
            {
                return _selectedTreeItem;
            }

            set
            {
                if (_selectedTreeItem == value)
                {
                    return;
                }

                _selectedTreeItem = value;
                RaisePropertyChanged(SelectedTreeItemPropertyName);
            }
        }

        private const string SelectedPropertyItemPropertyName = "SelectedPropertyItem";

        private SsisItem _selectedPropertyItem;

        /// <summary>
        /// Sets and gets the SelectedPropertyItem property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public SsisItem SelectedPropertyItem
        {
            get
            {
                return _selectedPropertyItem;
            }

            set
            {
                if (_selectedPropertyItem == value)
                {
                    return;
                }

                _selectedPropertyItem = value;
                RaisePropertyChanged(SelectedPropertyItemPropertyName);
                // OK is enabled only once a property is chosen.
                OkCommand.RaiseCanExecuteChanged();
            }
        }

        /// <summary>
        /// Shows "N/A" when there is no element or it was never refreshed; otherwise the local time
        /// in the current culture's general short date and short time pattern.
        /// </summary>
        public string LastRefreshed { get { return _element == null || !_element.LastRefreshed.HasValue ? "N/A" : _element.LastRefreshed.Value.ToLocalTime().ToString("g"); } }

        private bool _isBusy;
        /// <summary>
        /// Set true by Refresh and back to false on the dispatcher in RefreshMetadata's finally
        /// block.
        /// </summary>
        public bool IsBusy
        {
            get { return _isBusy; }
            set
            {
                if (_isBusy == value)
                {
                    return;
                }

                _isBusy = value;
                RaisePropertyChanged("IsBusy");
            }
        }

        #endregion

        #region Static Text
        public string ValueOrResourceKeyDescription { get; private set; }
        public string PropertiesListDescription { get; private set; }
        #endregion

        #endregion

        #region Constructor

        public PropertyAccessEditorViewModel(Guid token, IDispatcher dispatcher, IExtendedDialogProvider dialogProvider, bool inSetPropertyMode)
            : base(token, dispatcher, dialogProvider)
        {
            _inSetPropertyMode = inSetPropertyMode;
            RootItems = new ObservableCollection<SsisItem>();
            SelectablePackages = new ObservableCollection<ITestResource>();
            AccessItems = new ObservableCollection<PropertyAccessItem>();
            AddCommand = new RelayCommand(Add, () => _selectedPackage != null);
            EditCommand = new RelayCommand(Edit, () => _selectedAccessItem != null);
            DeleteCommand = new RelayCommand(Delete, () => _selectedAccessItem != null);
            // Set mode accepts an empty value here and leaves the check to Ok's type conversion,
            // while get mode needs a non-blank resource key.
            OkCommand = new RelayCommand(Ok, () => _selectedPropertyItem != null && ( _inSetPropertyMode || !string.IsNullOrWhiteSpace(ValueOrResourceKey)));
            CancelCommand = new RelayCommand(Cancel);
            // Refresh is enabled only when a structure has been loaded.
            RefreshCommand = new RelayCommand(Refresh, () => _element != null && _element.Structure != null);
            ValueOrResourceKeyDescription = inSetPropertyMode ? "Value:" : "Resource key:";
            PropertiesListDescription = inSetPropertyMode ? "Properties to set:" : "Properties to get:";
        }

        #endregion

        #region Operations

        /// <summary>
        /// Clears the form and the edited item, so Ok appends a new entry instead of replacing one.
        /// </summary>
        private void Add()
        {
            SelectedTreeItem = null;
            SelectedPropertyItem = null;
            ValueOrResourceKey = string.Empty;
            _editableAccessItem = null;
            Page = PropertyAccessEditorPage.AddEdit;
        }

        private void Edit()
        {
            if (_selectedAccessItem == null)
            {
                return;
            }

            _editableAccessItem = _selectedAccessItem;
            ValueOrResourceKey = _selectedAccessItem.ValueOrResourceKey;
            // Flattens all tree nodes through Children, so matches can be found at any depth.
            var allItems = RootItems.SelectMany(x => x.Flatten(y => y.Children)).ToList();
            // The node is the first whose path plus ".Properties" prefixes the item's path,
            // ignoring case; for example, node "Pkg" matches item path "Pkg.Properties.Name".
            SelectedTreeItem =
                allItems.FirstOrDefault(
                    x =>
                        _selectedAccessItem.Path.StartsWith(x.Path + ".Properties", StringComparison.OrdinalIgnoreCase));
            // Matches the property by exact, case-sensitive path; it stays null if the reloaded
            // structure no longer holds that path, which keeps OK disabled.
            SelectedPropertyItem =
                allItems
                    .Where(x => x.Properties != null)
                    .SelectMany(x => x.Properties)
                    .FirstOrDefault(x => x.Path == _selectedAccessItem.Path);
            Page = PropertyAccessEditorPage.AddEdit;
        }

        /// <summary>
        /// Clears the selection first so Edit and Delete disable, then removes the item and writes
        /// the list back to the element.
        /// </summary>
        private void Delete()
        {
            if (SelectedAccessItem != null)
            {
                var item = SelectedAccessItem;
                SelectedAccessItem = null;
                AccessItems.Remove(item);
                SynchronizeAccessItems();
                CommitRequired.Raise(this);
            }
        }

        /// <summary>
        /// In set mode the value must convert to the property's type before it is stored; in get
        /// mode no check is made.
        /// </summary>
        private void Ok()
        {
            if (_selectedPropertyItem == null)
            {
                return;
            }

            var typeName = _selectedPropertyItem.TypeName;

            if (_inSetPropertyMode)
            {
                // If the type name does not resolve, the value is stored without any check.
                var type = System.Type.GetType(typeName);

                if (type != null)
                {
                    var wasSuccessful = false;

                    try
                    {
                        var value = ValueOrResourceKey;
                        // The converted result is discarded; the call only tests the value. For
                        // example, "abc" against System.Int32 throws FormatException, and an
                        // out-of-range number throws OverflowException.
                        Convert.ChangeType(value, type, CultureInfo.CurrentCulture);
                        wasSuccessful = true;
                    }
                    catch (InvalidCastException)
                    {
                    }
                    catch (FormatException)
                    {
                    }
                    catch (OverflowException)
                    {
                    }

                    if (!wasSuccessful)
                    {
                        // Shows the error and stays on the form without changing any item.
                        DialogProvider.ShowError("Value invalid", string.Format(CultureInfo.CurrentCulture, "Could not interpret the value '{0}' as type '{1}", ValueOrResourceKey, typeName));
                        return;
                    }
                }
            }

            if (_editableAccessItem != null)
            {
                // The edited item is removed and the new one appended, so an edited entry moves to
                // the end of the list.
                AccessItems.Remove(_editableAccessItem);
            }


            // Items have private setters, so an edit always creates a new item rather than
            // changing the old one.
            AccessItems.Add(new PropertyAccessItem(_selectedPropertyItem.Name, _selectedPropertyItem.Path, ValueOrResourceKey, typeName));
            SynchronizeAccessItems();
            CommitRequired.Raise(this);
            // Returns Home only after the list has been synced and the commit raised.
            Page = PropertyAccessEditorPage.Home;
        }

        private void Cancel()
        {
            Page = PropertyAccessEditorPage.Home;
        }

        private void Refresh()
        {
            IsBusy = true;

            // Must run in a task, or the busy indicator doesn't show.
            Task.Factory.StartNew(RefreshMetadata);
        }

        /// <summary>
        /// Runs on a worker thread; a return inside the try still runs finally, so IsBusy is always
        /// reset.
        /// </summary>
        private void RefreshMetadata()
        {
            try
            {
                if (_element == null || _element.Structure == null)
                {
                    return;
                }

                // The slow metadata reload stays on this background thread.
                _element.RefreshMetadata();

                // Background thread needs to run UI stuff on the dispatcher thread.
                Dispatch(() =>
                         {
                             // The collections are rebuilt from scratch; reloading sets
                             // SelectedPackage again, which rebuilds the tree and raises
                             // CommitRequired.
                             SelectablePackages.Clear();
                             AccessItems.Clear();
                             RootItems.Clear();
                             LoadPackagesAccessItemsAndStructure();

                             // The list is materialised so items can be removed from AccessItems
                             // while iterating.
                             var invalidItems = AccessItems.Where(x => x.IsInvalid).ToList();

                             // Asks only when invalid items exist; a "yes" removes them from both
                             // the element's properties and the view list, while "no" keeps them.
                             if (invalidItems.Any(x => x.IsInvalid) && DialogProvider.ShowYesNo(DialogType.Question, Strings.PropertyAccessEditorViewModel_RefreshMetadata_Invalid_Item_s_, Strings.PropertyAccessEditorViewModel_RefreshMetadata_Some_items_are_no_longer_valid_due_to_package_changes_and_should_be_removed__Would_you_like_to_remove_invalid_items_now_))
                             {
                                 invalidItems.Each(x =>
                                                   {
                                                       _element.Properties.Remove(x);
                                                       AccessItems.Remove(x);
                                                   });
                             }

                             RaisePropertyChanged("LastRefreshed");
                         });
            }
            catch (Exception ex)
            {
                // Errors are shown on the dispatcher because the dialog is UI work and this code
                // runs on the worker thread.
                Dispatch(() => DialogProvider.ShowException(ex, "Refresh Metadata" /* Do not localize this, as it is a literal like the stack overflow message */, false, null));
            }
            finally
            {
                Dispatch(() => IsBusy = false);
            }
        }

        /// <summary>
        /// Makes AccessItems the source of truth by rewriting the element's list in the same order,
        /// then rechecks the items.
        /// </summary>
        private void SynchronizeAccessItems()
        {
            if (_element != null)
            {
                _element.Properties.Clear();
                AccessItems.Each(_element.Properties.Add);
                RevalidateAccessItems();
            }
        }

        /// <summary>
        /// Entry point for the owning view: it swaps in the element and reloads the packages, items
        /// and tree.
        /// </summary>
        public void SetElement(PropertiesAction element)
        {
            SelectablePackages.Clear();
            AccessItems.Clear();
            _element = element;
            LoadPackagesAccessItemsAndStructure();
        }

        private void LoadPackagesAccessItemsAndStructure()
        {
            if (_element != null)
            {
                // Resources can only be listed when the element belongs to a group or test;
                // otherwise the editor stays empty.
                if (_element.OwningGroup != null || _element.OwningTest != null)
                {
                    // Only resources whose type name equals PackageHolder's full name are offered
                    // as packages.
                    _element.GetAvailableTestResources().Where(x => x.TypeName == typeof(PackageHolder).FullName).Each(SelectablePackages.Add);
                    // If no resource matches the stored key, the selection becomes null; the
                    // setter side effects run whenever the value changes.
                    SelectedPackage = SelectablePackages.FirstOrDefault(x => x.ResourceKey == _element.PackageHolderKey);
                    _element.Properties.Each(AccessItems.Add);
                    var structure = _element.Structure;
                    if (structure != null)
                    {
                        // The tree is rebuilt here as well, because the setter above returns early
                        // when the package is unchanged.
                        RootItems.Clear();
                        RootItems.Add(structure);
                    }
                    RaisePropertyChanged("LastRefreshed");
                }
            }
        }
        #endregion

        /// <summary>
        /// Raised after the package key or the property list changes, so the owner can persist the
        /// element.
        /// </summary>
        public event EventHandler<EventArgs> CommitRequired;
    }
}
