using GarbeNix.Common;
using GarbeNix.UI.PropertyGrid;
using System;
namespace App.PropertyEditors
{
    /// <summary>
    /// Property item for any value type that never fails validation, for settings where every
    /// value, null included, is allowed.
    /// </summary>
    internal class PermissivePropertyStoreItem<TValue> : ValidatedPropertyStoreItem<TValue>
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="PermissivePropertyStoreItem{TValue}"/> class.
        /// </summary>
        /// <param name="propertyName">Name of the property.</param>
        /// <param name="displayName">The display name.</param>
        /// <param name="value">The value.</param>
        /// <param name="defaultValue">The default value.</param>
        /// <param name="description">The description.</param>
        /// <param name="category">The category.</param>
        /// <param name="saveValue">The save value action.</param>
        /// <param name="saveDirtyValue">Save the value to memory (copy) that is written to the UI or returned as a dirty value.</param>
        public PermissivePropertyStoreItem(string propertyName, string displayName, TValue value, TValue defaultValue, string description, string category, Action<TValue> saveValue, Action<TValue> saveDirtyValue)
            : base(propertyName, displayName, value, defaultValue, description, category, saveValue, saveDirtyValue)
        {
        }

        /// <summary>
        /// Validates the value.
        /// </summary>
        /// <param name="value">The value.</param>
        /// <param name="errorMessage">The error message.</param>
        /// <returns>Always true.</returns>
        protected override bool ValidateValue(TValue value, out string errorMessage)
        {
            // Always valid; the empty message means no error is shown for this item.
            errorMessage = string.Empty;
            return true;
        }
    }
}
