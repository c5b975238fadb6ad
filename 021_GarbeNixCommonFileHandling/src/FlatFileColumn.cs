using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;

namespace GarbeNix.Common.FileHandling {
    /// <summary>
    /// A column of a flat file: its name, the types its values can be read as, the selected type
    /// and, for fixed-width files, its width.
    /// </summary>
    public class FlatFileColumn : INotifyPropertyChanged {
        private string _columnName;
        private Type _selectedType;
        private int _width;

        /// <summary>
        /// Initializes a new instance of the <see cref="FlatFileColumn"/> class. The first parseable
        /// type is selected, or string when there is none.
        /// </summary>
        /// <param name="columnName">Name of the column.</param>
        /// <param name="parseableTypes">The types the column's values can be read as.</param>
        public FlatFileColumn(string columnName, IEnumerable<Type> parseableTypes) {
            _columnName = columnName;
            ParseableTypes = (parseableTypes ?? Enumerable.Empty<Type>()).ToList();
            _selectedType = ParseableTypes.FirstOrDefault() ?? typeof(string);
        }

        public event PropertyChangedEventHandler PropertyChanged;

        public IList<Type> ParseableTypes { get; }

        public string ColumnName {
            get { return _columnName; }
            set {
                if (_columnName == value) { return; }
                _columnName = value;
                OnPropertyChanged(nameof(ColumnName));
            }
        }

        public Type SelectedType {
            get { return _selectedType; }
            set {
                if (_selectedType == value) { return; }
                _selectedType = value;
                OnPropertyChanged(nameof(SelectedType));
            }
        }

        public int Width {
            get { return _width; }
            set {
                if (_width == value) { return; }
                _width = value;
                OnPropertyChanged(nameof(Width));
            }
        }

        /// <summary>
        /// Creates a copy of this column.
        /// </summary>
        public FlatFileColumn Clone() {
            return new FlatFileColumn(_columnName, ParseableTypes) { SelectedType = _selectedType, Width = _width };
        }

        private void OnPropertyChanged(string propertyName) {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }
    }
}
