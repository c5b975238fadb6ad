using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using GarbeNix.Common.FileHandling.Properties;

namespace GarbeNix.Common.FileHandling {
    /// <summary>
    /// Probes the column types of rows fed to it: each column keeps the types that every non-empty
    /// value fed so far can be read as, and the most specific of them is its selected type.
    /// </summary>
    internal class ArrayTypeProber {
        private readonly List<List<Type>> _types = new List<List<Type>>();
        private readonly List<string> _names = new List<string>();

        /// <summary>
        /// Gets whether at least one row has been fed.
        /// </summary>
        public bool Initialized { get; private set; }

        public bool HasHeaderRow { get; set; }

        /// <summary>
        /// Gets the probed columns; a column without a name is called "Column n".
        /// </summary>
        public IEnumerable<FlatFileColumn> Columns {
            get {
                return _types.Select((types, i) => new FlatFileColumn(
                                         i < _names.Count && !string.IsNullOrEmpty(_names[i])
                                             ? _names[i]
                                             : string.Format(CultureInfo.CurrentCulture, Strings.ArrayTypeProber_Columns_Column__0_, i + 1),
                                         types));
            }
        }

        /// <summary>
        /// Narrows the column types by one row; a row with more fields adds columns. A null row is
        /// ignored.
        /// </summary>
        public void Feed(IList<string> row) {
            if (row == null) {
                return;
            }

            Initialized = true;
            for (var i = 0; i < row.Count; i++) {
                if (i == _types.Count) {
                    _types.Add(SimplisticTypeProber.ProbedTypes.ToList());
                }

                if (!string.IsNullOrEmpty(row[i])) {
                    _types[i].RemoveAll(type => !SimplisticTypeProber.CanParse(row[i], type));
                }
            }
        }

        /// <summary>
        /// Gets whether every non-empty value of the row can be read as its column's selected type.
        /// </summary>
        public bool IsMatch(IList<string> row) {
            if (row == null) {
                return false;
            }

            for (var i = 0; i < Math.Min(row.Count, _types.Count); i++) {
                if (!string.IsNullOrEmpty(row[i]) && !SimplisticTypeProber.CanParse(row[i], _types[i].First())) {
                    return false;
                }
            }

            return true;
        }

        public void SetColumnNames(IList<string> names) {
            _names.Clear();
            if (names != null) {
                _names.AddRange(names);
            }
        }
    }
}
