using System;
using System.Collections.Generic;
using System.Linq;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;

namespace GarbeNix.CarbonFramework.UI.ViewModel
{
    /// <summary>
    /// View model for the filters window.
    /// </summary>
    public class FiltersWindowViewModel : ViewModelBase
    {
        private readonly IFilterProvider _filterProvider;

        private FilterEntry _selectedItem;

        /// <summary>
        /// Initializes a new instance of the <see cref="FiltersWindowViewModel"/> class.
        /// </summary>
        /// <param name="filterProvider">The filter provider.</param>
        /// <exception cref="System.ArgumentNullException">filterProvider is null.</exception>
        public FiltersWindowViewModel(IFilterProvider filterProvider)
        {
            if (filterProvider == null)
            {
                throw new ArgumentNullException("filterProvider");
            }

            _filterProvider = filterProvider;
            // A sorted copy of the provider's entries is taken once here; later removals are
            // applied to both.
            FilterEntries = new System.Collections.ObjectModel.ObservableCollection<FilterEntry>(
                _filterProvider.FilterEntries.OrderBy(x => x, new FilterEntryComparer()));

            RemoveFilter = new RelayCommand(RemoveFilterCommand);
        }

        /// <summary>
        /// Gets the filter entries.
        /// </summary>
        public System.Collections.ObjectModel.ObservableCollection<FilterEntry> FilterEntries
        {
            get;
            private set;
        }

        /// <summary>
        /// Gets a value indicating whether filters have been changed (i.e. were updated).
        /// </summary>
        public bool FiltersChanged
        {
            get; 
            private set;
        }

        /// <summary>
        /// Gets the remove filter command.
        /// </summary>
        public RelayCommand RemoveFilter
        {
            get;
            private set;
        }

        /// <summary>
        /// Gets or sets the selected item.
        /// </summary>
        public FilterEntry SelectedItem
        {
            get 
            { 
                return _selectedItem; 
            }

            set
            {
                // Compare null-ness before assigning, so SelectedItemAvailable is raised only when
                // the selection goes from none to some or back, not when one entry replaces
                // another.
                var newValue = value == null;
                var oldValue = _selectedItem == null;
                
                if (_selectedItem != value)
                {
                    _selectedItem = value;
                    RaisePropertyChanged("SelectedItem");
                }

                if (newValue != oldValue)
                {
                    RaisePropertyChanged("SelectedItemAvailable");
                }
            }
        }

        /// <summary>
        /// Gets a value indicating whether <see cref="SelectedItem"/> is available.
        /// </summary>
        public bool SelectedItemAvailable
        {
            get
            {
                return _selectedItem != null;
            }
        }

        private void RemoveFilterCommand()
        {
            // The command is always executable, so an empty selection is ignored here.
            if (_selectedItem == null)
            {
                return;
            }

            // An entry with a type name and a property name hides one property of that type; a
            // type name alone hides the whole type; no type name means a property hidden on every
            // type.
            if (!string.IsNullOrEmpty(_selectedItem.ObjectTypeName))
            {
                if (!string.IsNullOrEmpty(_selectedItem.PropertyKeyName))
                {
                    _filterProvider.RemovePropertyFilter(_selectedItem.ObjectTypeName, _selectedItem.PropertyKeyName);
                }
                else
                {
                    _filterProvider.RemoveObjectFilter(_selectedItem.ObjectTypeName);
                }
            }
            else
            {
                _filterProvider.RemovePropertyFilter(_selectedItem.PropertyKeyName);
            }

            // Remove from the visible list only after the provider call, so an exception there
            // leaves the entry shown.
            FilterEntries.Remove(_selectedItem);
            // Use the property rather than the field, so the view is told both that the selection
            // is gone and that removal is no longer available.
            SelectedItem = null;
            // Stays true once set; the caller reads it after the dialog closes to decide whether
            // to refresh.
            FiltersChanged = true;
        }
    }
}
