#define CODE_ANALYSIS

using System;
using System.Globalization;

using GarbeNix.UI.PropertyGrid;

namespace App.PropertyEditors
{
    /// <summary>
    /// Represents a validated item within a <see cref="System.Windows.Forms.PropertyGrid"/> control.
    /// </summary>
    /// <typeparam name="T">The type of the property value.</typeparam>
    internal class ValidatedNumericPropertyStoreItem<T> : ValidatedPropertyStoreItem<T> where T : struct, IComparable<T>
    {
        private readonly T? _maxValue;
        private readonly T? _minValue;

        /// <summary>
        /// Either limit may be null, which leaves that side of the range unchecked; both null
        /// accepts every value.
        /// </summary>
        public ValidatedNumericPropertyStoreItem(
            string propertyName,
            string displayName,
            T value,
            T defaultValue,
            string description,
            string category,
            Action<T> saveValue,
            Action<T> saveDirtyValue,
            T? min,
            T? max)
            : base(propertyName,
                     displayName,
                     value,
                     defaultValue,
                     description,
                     category,
                     saveValue,
                     saveDirtyValue)
        {
            _minValue = min;
            _maxValue = max;
        }

        /// <summary>
        /// Performs cusom validation on a proposed value.
        /// </summary>
        /// <param name="value">The value to test.</param>
        /// <param name="errorMessage">Will contain a localized error message if validation fails.</param>
        /// <returns><see langword="true"/> if validation succeeds, <see langword="false"/> otherwise.</returns>
        protected override bool ValidateValue(T value, out string errorMessage)
        {
            // Bounds are inclusive: a value equal to the minimum or maximum passes. Comparison
            // uses IComparable<T>, so the order of T decides, e.g. with min 1 and max 10, 0 fails,
            // 1 and 10 pass.
            if (_minValue.HasValue && (value.CompareTo(_minValue.Value) < 0))
            {
                // The message is formatted with the current culture so the limit shows in the
                // user's number format; the first placeholder is the display name, the second the
                // limit.
                errorMessage = String.Format(CultureInfo.CurrentCulture, 
                                              ValidationMessages.ValidatableNumericProperty_ValueHasMinimumValue,
                                              DisplayName,
                                              _minValue.Value);
                return false;
            }

            // The minimum is checked first, so a value can report only one failure per call.
            if (_maxValue.HasValue && (value.CompareTo(_maxValue.Value) > 0))
            {
                errorMessage = String.Format(CultureInfo.CurrentCulture,
                                              ValidationMessages.ValidatableNumericProperty_ValueHasMaximumValue,
                                              DisplayName,
                                              _maxValue.Value);
                return false;
            }

            // Success returns an empty message rather than null, so the grid clears any earlier
            // error text on the item.
            errorMessage = String.Empty;
            return true;
        }
    }
}
