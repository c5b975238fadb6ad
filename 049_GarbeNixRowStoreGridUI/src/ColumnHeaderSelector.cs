using System;
using System.Windows;
using System.Windows.Controls;

namespace GarbeNix.RowStoreGrid.UI
{
    /// <summary>
    /// A template selector selecting a column header template.
    /// </summary>
    public class ColumnHeaderSelector: DataTemplateSelector
    {
        private readonly bool _isKey;
        private readonly DataTemplate _plainHeader;
        private readonly DataTemplate _keyHeader;

        /// <summary>
        /// Initializes a new instance of the <see cref="ColumnHeaderSelector"/> class.
        /// </summary>
        /// <param name="isKey">if set to <c>true</c> [is key].</param>
        /// <param name="plainHeader">The plain header.</param>
        /// <param name="keyHeader">The key header.</param>
        public ColumnHeaderSelector(bool isKey, DataTemplate plainHeader, DataTemplate keyHeader)
        {
            // Both templates are required even when only one is ever returned, because the key
            // flag is fixed when the column is built.
            if (plainHeader == null) throw new ArgumentNullException("plainHeader");
            if (keyHeader == null) throw new ArgumentNullException("keyHeader");
            _isKey = isKey;
            _plainHeader = plainHeader;
            _keyHeader = keyHeader;
        }

        /// <summary>
        /// When overridden in a derived class, returns a <see cref="T:System.Windows.DataTemplate" /> based on custom logic.
        /// </summary>
        /// <param name="item">The data object for which to select the template.</param>
        /// <param name="container">The data-bound object.</param>
        /// <returns>
        /// Returns a <see cref="T:System.Windows.DataTemplate" /> or null. The default value is null.
        /// </returns>
        public override DataTemplate SelectTemplate(object item, DependencyObject container)
        {
            // The item is ignored; the choice depends only on whether the column was a key column
            // when it was created.
            if (!_isKey) return _plainHeader;
            return _keyHeader;
        }
    }
}
