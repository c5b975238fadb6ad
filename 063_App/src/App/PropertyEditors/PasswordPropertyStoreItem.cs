namespace App.PropertyEditors
{
    using System;
    using System.ComponentModel;
    using GarbeNix.UI.PropertyGrid;

    /// <summary>
    /// Property item for a password: the text is shown masked in the grid, and any value, including
    /// empty or null, is accepted.
    /// </summary>
    internal class PasswordPropertyStoreItem : ValidatedPropertyStoreItem<string>
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="PasswordPropertyStoreItem"/> class.
        /// </summary>
        /// <param name="propertyName">Name of the property.</param>
        /// <param name="displayName">The display name.</param>
        /// <param name="value">The password.</param>
        /// <param name="defaultValue">The default password.</param>
        /// <param name="description">The description.</param>
        /// <param name="category">The category.</param>
        /// <param name="saveValue">The save value action.</param>
        /// <param name="saveDirtyValue">Save the value to memory (copy) that is written to the UI or returned as a dirty value.</param>
        public PasswordPropertyStoreItem(string propertyName, string displayName, string value, string defaultValue, string description, string category, Action<string> saveValue, Action<string> saveDirtyValue)
            : base(propertyName, displayName, value, defaultValue, description, category, saveValue, saveDirtyValue)
        {
            // PasswordPropertyTextAttribute(true) tells the grid to show the text masked instead
            // of in plain view.
            Attributes.Add(new PasswordPropertyTextAttribute(true));
        }

        /// <summary>
        /// Validates the value.
        /// </summary>
        /// <param name="value">The value.</param>
        /// <param name="errorMessage">The error message.</param>
        /// <returns>True if the password is valid, otherwise false.</returns>
        protected override bool ValidateValue(string value, out string errorMessage)
        {
            // Every value is accepted, so the error message is always empty.
            errorMessage = string.Empty;
            return true;
        }
    }
}
