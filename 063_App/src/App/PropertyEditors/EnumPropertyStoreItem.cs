namespace App.PropertyEditors
{
    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using System.Linq;
    using GarbeNix.UI.PropertyGrid;

    /// <summary>
    /// Used to model enumerated values.
    /// </summary>
    /// <typeparam name="T">The enum type of the value.</typeparam>
    internal class EnumPropertyStoreItem<T> : ValidatedPropertyStoreItem<T>
        where T : struct
    {
        /// <summary>
        /// Initializes a new <see cref="EnumPropertyStoreItem{T}" />.
        /// </summary>
        /// <param name="propertyName">The name of the property.</param>
        /// <param name="displayName">The display name of the property.</param>
        /// <param name="value">The initial value of the property.</param>
        /// <param name="defaultValue">The default value of the property.</param>
        /// <param name="description">The description of the property.</param>
        /// <param name="category">The category of the property.</param>
        /// <param name="saveValue">A callback to save changes to the property.</param>
        /// <param name="saveDirtyValue">A callback to save preview changes to the property.</param>
        /// <exception cref="ArgumentException"><c>T</c> is not an enumerated type.</exception>
        public EnumPropertyStoreItem(string propertyName, string displayName, T value, T defaultValue, string description, string category,
                            Action<T> saveValue, Action<T> saveDirtyValue) :
            base(propertyName, displayName, value, defaultValue, description, category, saveValue, saveDirtyValue)
        {
            // Checked at run time because the struct constraint alone admits any value type, not
            // just enums.
            if (!typeof(T).IsEnum) throw new ArgumentException("T for EnumProperty must be an enumerated type");
            // Maps text to an enum member by name, ignoring case. For example, "red" matches a
            // member named Red.
            Parse = v =>
            {
                var vs = v.ToString();
                var values = new List<T>(Enum.GetValues(typeof(T)).Cast<T>());
                // Only names are compared, so numeric text such as "1" is rejected. Text that
                // matches no member throws InvalidCastException.
                if (!values.Any(x => string.Equals(Convert.ToString(x, CultureInfo.InvariantCulture), vs, StringComparison.OrdinalIgnoreCase)))
                    throw new InvalidCastException();
                // If two names differ only in case, the first in Enum.GetValues order wins.
                return values.First(x => string.Equals(Convert.ToString(x, CultureInfo.InvariantCulture), vs, StringComparison.OrdinalIgnoreCase));
            };
        }

        /// <summary>
        /// Validates the value of the property.
        /// </summary>
        /// <param name="value">The value to validate.</param>
        /// <param name="errorMessage">The error message.</param>
        /// <returns><c>true</c> if the value is valid, else <c>false</c>.</returns>
        protected override bool ValidateValue(T value, out string errorMessage)
        {
            // Every value of T is accepted, since Parse already rejects unknown names.
            errorMessage = string.Empty;
            return true;
        }
    }
}
