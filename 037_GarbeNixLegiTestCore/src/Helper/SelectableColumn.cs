/*
 * Holds a column name with two bindable flags, whether the column is selected and whether
 * selection is allowed, and raises a property-change event only when a flag's value actually
 * changes.
 */
using GalaSoft.MvvmLight;

namespace GarbeNix.LegiTest.Core.Helper
{
    public class SelectableColumn : ViewModelBase
    {
        private readonly string _columnName;
        private bool _isSelected;
        private bool _isSelectionEnabled;

        /// <summary>
        /// IsSelectionEnabled is not set here, so it starts as false; the initial IsSelected value
        /// raises no event.
        /// </summary>
        public SelectableColumn(string columnName, bool isSelected)
        {
            _columnName = columnName;
            _isSelected = isSelected;
        }

        public string ColumnName => _columnName;

        public bool IsSelected
        {
            get { return _isSelected; }
            set
            {
                // Assigning the current value returns early, so bound views get no redundant
                // notification.
                if (_isSelected == value)
                {
                    return;
                }

                _isSelected = value;
                RaisePropertyChanged("IsSelected");
            }
        }

        public bool IsSelectionEnabled
        {
            get { return _isSelectionEnabled; }
            set
            {
                if (_isSelectionEnabled == value)
                {
                    return;
                }

                _isSelectionEnabled = value;
                RaisePropertyChanged("IsSelectionEnabled");
            }
        }
    }
}
