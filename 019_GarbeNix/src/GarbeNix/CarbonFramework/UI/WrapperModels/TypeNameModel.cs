/*
 * Wraps a type descriptor as an entry in a type filter list. It holds the type's display and full
 * names and a two-way Excluded/Included state. A command toggles that state, and every real change
 * raises a change notification.
 */
using System;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;

using GarbeNix.CarbonFramework.Providers;

namespace GarbeNix.CarbonFramework.UI.WrapperModels
{
    internal class TypeNameModel : ViewModelBase
    {
        private string _displayName;
        private string _fullName;
        private FilterState _filterState;

        public TypeNameModel(TypeDescriptor typeDescriptor, IFilterProvider existingFilterProvider)
        {
            if (typeDescriptor == null)
            {
                throw new ArgumentNullException("typeDescriptor");
            }

            DisplayName = typeDescriptor.DisplayName;
            FullName = typeDescriptor.FullName;
            ChangeFilterStateCommand = new RelayCommand(ChangeFilterState);

            // Types start Included. When a filter provider is given and rejects the full type
            // name, the type starts Excluded instead; with no provider, every type starts
            // Included.
            _filterState = FilterState.Included;
            if (existingFilterProvider != null && !existingFilterProvider.ShouldIncludeObject(typeDescriptor.FullName))
            {
                _filterState = FilterState.Excluded;
            }
        }

        public RelayCommand ChangeFilterStateCommand { get; private set; }

        public string DisplayName
        {
            get
            {
                return _displayName;
            }

            private set
            {
                _displayName = value;
            }
        }

        public FilterState FilterState
        {
            get
            {
                return _filterState;
            }

            set
            {
                if (_filterState == value)
                {
                    return;
                }

                _filterState = value;
                RaisePropertyChanged("FilterState");
            }
        }

        public string FullName
        {
            get
            {
                return _fullName;
            }

            private set
            {
                _fullName = value;
            }
        }

        private void ChangeFilterState()
        {
            // Flips between the two states; any other current value, such as None, becomes
            // Excluded.
            FilterState = FilterState == FilterState.Excluded ? FilterState.Included : FilterState.Excluded;
        }
    }
}
