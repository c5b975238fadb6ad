#define CODE_ANALYSIS

using System;
using System.Globalization;
using System.Text.RegularExpressions;

using GarbeNix.UI.PropertyGrid;

namespace App.PropertyEditors
{
    /// <summary>
    /// Represents an item with string validation within a
    /// <see cref="System.Windows.Forms.PropertyGrid"/> control.
    /// </summary>
    internal class ValidatedStringPropertyStoreItem : ValidatedPropertyStoreItem<string> 
    {
        /// <summary>
        /// Null or empty means no pattern check, so every string passes.
        /// </summary>
        private readonly string _validationPattern;

        /// <summary>
        /// Builds an item without a pattern, so any value is accepted.
        /// </summary>
        public ValidatedStringPropertyStoreItem(string propertyName, string displayName, string value, string defaultValue, string description, string category, Action<string> saveValue, Action<string> saveDirtyValue)
            : this(propertyName, displayName, value, defaultValue, description, category, saveValue, saveDirtyValue, null)
        {
        }

        public ValidatedStringPropertyStoreItem(string propertyName, string displayName, string value, string defaultValue, string description, string category, Action<string> saveValue, Action<string> saveDirtyValue, string validationPattern)
            : base(propertyName, displayName, value, defaultValue, description, category, saveValue, saveDirtyValue)
        {
            _validationPattern = validationPattern;
        }

        /// <summary>
        /// Performs cusom validation on a proposed value.
        /// </summary>
        /// <param name="value">The value to test.</param>
        /// <param name="errorMessage">Will contain a localized error message if validation fails.</param>
        /// <returns><see langword="true"/> if validation succeeds, <see langword="false"/> otherwise.</returns>
        protected override bool ValidateValue(string value, out string errorMessage)
        {
            // Regex.IsMatch finds the pattern anywhere in the value; anchors such as ^ and $ are
            // needed to require a full match. A null value with a pattern set makes IsMatch throw.
            if (!String.IsNullOrEmpty(_validationPattern) && 
                  !Regex.IsMatch(value, _validationPattern))
            {
                // Only the display name goes into the message; the pattern itself is not shown to
                // the user.
                errorMessage = String.Format(CultureInfo.CurrentCulture,
                                              ValidationMessages.ValidatableStringProperty_ValueDidNotMatchPattern,
                                              DisplayName);

                return false;
            }

            // An empty message on success clears any earlier error text on the grid item.
            errorMessage = String.Empty;

            return true;
        }
    }
}
