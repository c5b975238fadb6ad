namespace App.PropertyEditors
{
    using System;
    using System.ComponentModel;
    using System.Globalization;
    using GarbeNix.UI.PropertyGrid;

    /// <summary>
    /// Property item for text that must hold a value; null and empty are rejected, but whitespace
    /// such as " " passes the check.
    /// </summary>
    internal class RequiredStringPropertyStoreItem : ValidatedPropertyStoreItem<string>
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="RequiredStringPropertyStoreItem"/> class.
        /// </summary>
        /// <param name="propertyName">Name of the property.</param>
        /// <param name="displayName">The display name.</param>
        /// <param name="value">The value.</param>
        /// <param name="defaultValue">The default value.</param>
        /// <param name="description">The description.</param>
        /// <param name="category">The category.</param>
        /// <param name="saveValue">The save value action.</param>
        /// <param name="saveDirtyValue">Save the value to memory (copy) that is written to the UI or returned as a dirty value.</param>
        public RequiredStringPropertyStoreItem(string propertyName, string displayName, string value, string defaultValue, string description, string category, Action<string> saveValue, Action<string> saveDirtyValue)
            : base(propertyName, displayName, value, defaultValue, description, category, saveValue, saveDirtyValue)
        {
        }

        /// <summary>
        /// Validates the value.
        /// </summary>
        /// <param name="value">The value.</param>
        /// <param name="errorMessage">The error message.</param>
        /// <returns>True if the value is valid, otherwise false.</returns>
        protected override bool ValidateValue(string value, out string errorMessage)
        {
            // IsNullOrEmpty does not trim, so a string made only of spaces counts as a value.
            if (string.IsNullOrEmpty(value))
            {
                // The display name is placed into the message so the user can see which field is
                // missing.
                errorMessage = string.Format(CultureInfo.CurrentCulture, ValidationMessages.Global_ItemMustHaveAValue, DisplayName);
                return false;
            }

            // A non-empty value is valid, and the error message must be empty rather than null.
            errorMessage = string.Empty;
            return true;
        }
    }
}
